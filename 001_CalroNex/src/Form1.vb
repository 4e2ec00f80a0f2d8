Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.io
Imports Microsoft.VisualBasic.DateAndTime
Imports GarlaLix
Imports System.Timers
Imports System.Threading.Timer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents BinToTextButton As System.Windows.Forms.Button

#Region "Variables"

#End Region
End Class
