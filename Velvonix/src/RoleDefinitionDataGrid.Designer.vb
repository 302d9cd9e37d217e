Imports Microsoft.VisualBasic
Namespace Velvonix


Partial Class RoleDefinitionDataGrid
End Class
End Namespace
