' Assembly attributes: the product's tests reach the Friend start-path modules (StartupHelpers, DomainTreeHelpers).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")>
