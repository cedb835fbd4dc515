Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Partial Public Class MyDAF
Partial Public Class cL_Company

End Class
End Class
