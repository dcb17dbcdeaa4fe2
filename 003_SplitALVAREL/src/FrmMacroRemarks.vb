' Declares an empty public class; Windows Forms is imported but unused here.
Imports System.Windows.Forms


Public Class FrmMacroRemarks

End Class
