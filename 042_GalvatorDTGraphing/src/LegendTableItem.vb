' Holds one statistics-table row: left label text, right value text.
Option Explicit On
Option Strict On

#Region " Imports "

Imports System

#End Region

Friend Structure LegendTableItem

    Public Property LeftText As String
    Public Property RightText As String

End Structure
