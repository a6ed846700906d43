Imports System.Runtime.InteropServices

Partial Public Class ApleExchangerDiagram ' MASTER (shared code), do NOT edit files in Exchanger_Diagram project directory
    Public Delegate Sub MouseClickEventHandler(ByVal Sender As Object, ByVal e As MouseClickEventArgs)
    Public Delegate Sub ExcelEnabledEventHandler(ByVal Sender As Object, ByVal e As ExcelEnabledEventArgs)
    Public Delegate Sub ConvertLengthEventHandler(ByVal Sender As Object, ByVal e As ConvertLengthEventArgs)
    Public Delegate Sub ShellZoomChangedEventHandler(ByVal Sender As Object, ByVal e As AspenTech.EDR.Infrastructure.Events.ShellZoomChangedEventArgs)
#Region "ExcelEnabledEventArgs object (no corresponding VB.Net class)"

    ' this class is for exchanger addon it calls in excel sheet to draw the picture
    <ProgId("ExcelEnabledEventArgs_NET.ExcelEnabledEventArgs")> _
    Public NotInheritable Class ExcelEnabledEventArgs
        Inherits EventArgs
        Public Enabled_Renamed As Boolean
        Public Sub New(ByRef Enabled_Renamed As Boolean)
            MyBase.New()
            Me.Enabled_Renamed = Enabled_Renamed
        End Sub

    End Class
#End Region
#Region "ConvertLengthEventArgs object (no corresponding VB.Net class)"

    <ProgId("ConvertLengthEventArgs_NET.ConvertLengthEventArgs")> _
    Public NotInheritable Class ConvertLengthEventArgs
        Inherits EventArgs
        Public Length As Single
        Public OutputUnits As Short
        Public sValue As String
        Public Sub New(ByRef Length As Single, ByRef OutputUnits As Short, ByRef sValue As String)
            MyBase.New()
            Me.Length = Length
            Me.OutputUnits = OutputUnits
            Me.sValue = sValue
        End Sub

    End Class

#End Region

#Region "MouseClickEventArgs object (no corresponding VB.Net class)"

    ' this clas is for the exchanger when user clicks somewhere after the diagram  is displayed
    <ProgId("MouseClickEventArgs_NET.MouseClickEventArgs")> _
    Public NotInheritable Class MouseClickEventArgs
        Inherits EventArgs
        Public Button As Short
        Public Sub New(ByRef Button As Short)
            MyBase.New()
            Me.Button = Button
        End Sub

    End Class
#End Region
End Class
