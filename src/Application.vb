Imports Microsoft.VisualBasic
Imports System
Imports System.Windows
Imports System.Windows.Controls

Public Partial Class Application
    Inherits System.Windows.Application

End Class
