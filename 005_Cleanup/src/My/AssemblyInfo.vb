' Assembly attributes: the product's tests reach the wizard's Friend views.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")>
