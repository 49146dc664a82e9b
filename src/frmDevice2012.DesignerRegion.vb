Imports System
Imports System.Management
Imports System.IO.Ports
Imports System.Math


Partial Public Class frmDevice2012

    Inherits System.Windows.Forms.Form

#Region " Windows Form デザイナで生成されたコード "

#End Region

End Class
