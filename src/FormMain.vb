Imports System.Drawing.Drawing2D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Dim CurZ As Integer



    Private lMag As Integer

    ''' <summary>
    ''' Measure tool type variable to hold the currently selected type of measuring tool
    ''' </summary>
    ''' <remarks></remarks>
    Private MSel As Database.MeasureType
    Private mDx As Integer
    Private mDy As Integer
    Private mDxx As Integer
    Private mDyy As Integer
    Private mMx As Integer
    Private mMy As Integer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
