' Keeps an ordered, growable array of PXGCurve objects together with one summary-graph type
' setting, and exposes the curves by index and through enumeration. New starts the array empty,
' each Add appends one named curve so curves keep insertion order, and Dispose disposes each curve
' once.
Option Explicit On

Imports System.Collections

Class PXGCurves
    Implements IDisposable, IEnumerable

#Region "Member Variables"

    Private m_Curves() As PXGCurve
    Private m_GraphSummaryType As SummaryGraphSpecialType

    Private m_Disposed As Boolean = False

#End Region

#Region "Properties"
    Public Property GraphSummaryType() As SummaryGraphSpecialType
        Get
            Return (m_GraphSummaryType)
        End Get
        Set(ByVal Value As SummaryGraphSpecialType)
            m_GraphSummaryType = Value
        End Set
    End Property


#End Region

#Region "Collection Properties"
    Public ReadOnly Property Count() As Integer
        Get
            Return (m_Curves.Length)
        End Get
    End Property

    Friend Sub Initialize()
        Me.m_GraphSummaryType = SummaryGraphSpecialType.SummaryGraphSpecialNone
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As PXGCurve
        Get
            ' An index past the end is clamped to the last curve, so with three curves Item(7)
            ' returns Item(2); with no curves the clamped index is -1 and the array access throws.
            If index > (m_Curves.Length - 1) Then index = m_Curves.Length - 1
            Return (m_Curves(index))
        End Get
    End Property
#End Region

#Region "Collection Methods"
    Public Function Add(ByVal p_CurveName As String, Optional ByVal p_InputOrOutput As Integer = 0, Optional ByVal p_dataSnapShotHandle As Double = 0, Optional ByVal p_DistributionString As String = "", Optional ByVal p_cHVars As Integer = 0) As PXGCurve
        On Error GoTo l_ErrorHandler

        Dim l_Curve As PXGCurve
        l_Curve = New PXGCurve
        l_Curve.CurveName = p_CurveName
        ' Grows the array by one slot and keeps the existing curves; the new curve goes in the
        ' last slot, so with two curves it lands at index 2.
        ReDim Preserve m_Curves(m_Curves.Length)
        m_Curves(m_Curves.Length - 1) = l_Curve
' Success also falls through to this label, with Err.Number 0, and the new curve is returned; any
' runtime error above surfaces as InvalidOperationException.
l_ErrorHandler:
        If Err.Number <> 0 Then Throw New InvalidOperationException("Add Curve")
        Return l_Curve
    End Function
#End Region
#Region "New Class"
    Public Sub New()
        ' ReDim to -1 makes a zero-length array, so Count, Dispose and enumeration work before any
        ' Add.
        ReDim m_Curves(-1)
        Me.Initialize()
    End Sub
#End Region

#Region "Dispose & IDisposable Members"
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Me.m_Disposed Then
            Dim l_Index As Integer

            For l_Index = 0 To m_Curves.Length - 1
                m_Curves(l_Index).Dispose()
            Next l_Index
            Me.m_Disposed = True
        End If
    End Sub

#End Region
#Region "IEnumerable Members"
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Curves.GetEnumerator()
    End Function
#End Region

End Class
