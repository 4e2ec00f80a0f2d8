Imports System.ComponentModel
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

    ''' <summary>
    ''' What a report of a background worker tells ProgressChanged: a job starts or finishes.
    ''' </summary>
    Friend Enum BackGroundWorkActions
        Start = 0
        Finish = 1
    End Enum

    ''' <summary>
    ''' The argument of a background worker and of each of its reports: an action and a list of items.
    ''' </summary>
    Friend Class BackGroundWorkersData
        Friend action As BackGroundWorkActions
        Friend data As New List(Of Object)

        Friend Sub New()
        End Sub

        Friend Sub New(action As BackGroundWorkActions, item As Object)
            Me.action = action
            data.Add(item)
        End Sub
    End Class

#End Region
End Class
