' Declares the frmCyclicSymmetry class, which adds no members in this file.
Imports System.Windows.Forms
Public Class frmCyclicSymmetry

End Class
