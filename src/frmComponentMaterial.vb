''' <summary>
''' Form class with no code of its own in this file.
''' </summary>
Public Class frmComponentMaterial

End Class
