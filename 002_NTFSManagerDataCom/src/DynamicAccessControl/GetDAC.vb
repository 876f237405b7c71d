' GetDAC: reads Dynamic Access Control data -- the central access policy applied to a path, and the
' central access policies and rules of a forest from Active Directory -- for PermissionManager and
' the apply-policy wizard. No part declared it; written from its callers.

Namespace Global.DynamicAccessControl
Public Class GetDAC

    ''' <summary>
    ''' capName receives the name of the central access policy applied to the folder or file, or
    ''' stays empty when none is applied. The policy sits in the SACL, so it is read with -audit.
    ''' </summary>
    Public Sub GetAppliedCAPonFolders(ByVal folderPath As String, ByRef capName As String)
        Dim rspace As Runspace = RunspaceFactory.CreateRunspace
        rspace.Open()
        rspace.SessionStateProxy.SetVariable("targetFolder", folderPath)
        Dim pipeline As Pipeline = rspace.CreatePipeline
        pipeline.Commands.AddScript("(get-acl $targetFolder -audit).CentralAccessPolicyName")
        Dim results As Collection(Of PSObject) = pipeline.Invoke()
        rspace.Close()
        For Each obj As PSObject In results
            If obj IsNot Nothing Then capName = obj.ToString()
        Next
    End Sub

    ''' <summary>Names of every central access policy of the forest.</summary>
    Public Function GetallavailableCAP(ByVal domainController As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each policy As DirectoryEntry In OpenClaimsContainer(domainController, "Central Access Policies").Children
            lst.Add(policy.Properties("cn").Value.ToString())
        Next
        Return lst
    End Function

    ''' <summary>Policies that can be applied, as "name#policy SID".</summary>
    Public Function GetallapplicableCAP(ByVal domainController As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each policy As DirectoryEntry In OpenClaimsContainer(domainController, "Central Access Policies").Children
            Dim capId As Object = policy.Properties("msAuthz-CentralAccessPolicyID").Value
            If capId IsNot Nothing Then
                lst.Add(policy.Properties("cn").Value.ToString() & "#" & New System.Security.Principal.SecurityIdentifier(CType(capId, Byte()), 0).Value)
            End If
        Next
        Return lst
    End Function

    ''' <summary>Names of the central access rules the named policy holds.</summary>
    Public Function GetallAvailableCARforCAP(ByVal domainController As String, ByVal capName As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each ruleDN As Object In FindPolicy(domainController, capName).Properties("msAuthz-MemberRulesInCentralAccessPolicy")
            lst.Add(New DirectoryEntry("LDAP://" & domainController & "/" & ruleDN.ToString()).Properties("cn").Value.ToString())
        Next
        Return lst
    End Function

    ''' <summary>The resource conditions of the named rule.</summary>
    Public Function GetAvailableCARcondition(ByVal domainController As String, ByVal ruleName As String, ByVal capName As String) As List(Of String)
        Return RuleValues(domainController, ruleName, "msAuthz-ResourceCondition")
    End Function

    ''' <summary>The description of the named rule.</summary>
    Public Function GetAvailableCARdescription(ByVal domainController As String, ByVal ruleName As String, ByVal capName As String) As List(Of String)
        Return RuleValues(domainController, ruleName, "description")
    End Function

    ''' <summary>Every central access rule as "name#distinguished name#SDDL of its permissions".</summary>
    Public Function GetallAvailableCARwithpermissions(ByVal domainController As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each rule As DirectoryEntry In OpenClaimsContainer(domainController, "Central Access Rules").Children
            lst.Add(rule.Properties("cn").Value.ToString() & "#" & rule.Properties("distinguishedName").Value.ToString() & "#" & _
                    Convert.ToString(rule.Properties("msAuthz-EffectiveSecurityPolicy").Value))
        Next
        Return lst
    End Function

    Private Function RuleValues(ByVal domainController As String, ByVal ruleName As String, ByVal attributeName As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each rule As DirectoryEntry In OpenClaimsContainer(domainController, "Central Access Rules").Children
            If String.Equals(rule.Properties("cn").Value.ToString(), ruleName, StringComparison.InvariantCultureIgnoreCase) Then
                For Each value As Object In rule.Properties(attributeName)
                    lst.Add(value.ToString())
                Next
            End If
        Next
        Return lst
    End Function

    Private Function FindPolicy(ByVal domainController As String, ByVal capName As String) As DirectoryEntry
        For Each policy As DirectoryEntry In OpenClaimsContainer(domainController, "Central Access Policies").Children
            If String.Equals(policy.Properties("cn").Value.ToString(), capName, StringComparison.InvariantCultureIgnoreCase) Then Return policy
        Next
        Throw New ArgumentException("Central access policy not found: " & capName)
    End Function

    ''' <summary>
    ''' The policies and rules live under CN=Claims Configuration,CN=Services in the configuration
    ''' naming context of the forest the domain controller serves.
    ''' </summary>
    Private Function OpenClaimsContainer(ByVal domainController As String, ByVal containerName As String) As DirectoryEntry
        Dim rootDse As New DirectoryEntry("LDAP://" & domainController & "/RootDSE")
        Return New DirectoryEntry("LDAP://" & domainController & "/CN=" & containerName & ",CN=Claims Configuration,CN=Services," & _
                                  rootDse.Properties("configurationNamingContext").Value.ToString())
    End Function

End Class
End Namespace
