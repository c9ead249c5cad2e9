' A tree node whose three kind flags are fixed at construction and exposed read-only; it shows its
' name as its text and carries a free-form details string.
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Public Class CircuitNode
	Inherits EDSL.Controls.Tree.Node
	Private isCircuitField As Boolean
	Private isGroupField As Boolean
	Private isRefField As Boolean
	Private detailsField As String
	Public Sub New(ByVal txt As String, ByVal iscirc As Boolean, _
				   ByVal isgrp As Boolean, ByVal isref As Boolean)
		Me.Text = txt
		Me.isCircuitField = iscirc
		Me.isGroupField = isgrp
		Me.isRefField = isref
	End Sub
	Public Property Name() As String
		Get
			Return Me.Text
		End Get
		Set(ByVal value As String)
			' Circuit and group nodes silently ignore renames. Other nodes require Tag to hold an
			' object with a Name member, which is kept equal to the displayed text.
			If Me.IsCircuit = False And Me.IsGroup = False Then
				Me.Text = value
				Me.Tag.Name = value
			End If
		End Set
	End Property
	Public Property Details() As String
		Get
			Return detailsField
		End Get
		Set(ByVal value As String)
			detailsField = value
		End Set
	End Property
	Public ReadOnly Property IsCircuit() As Boolean
		Get
			Return Me.isCircuitField
		End Get
	End Property
	Public ReadOnly Property IsGroup() As Boolean
		Get
			Return Me.isGroupField
		End Get
	End Property
	Public ReadOnly Property IsRefrigerant() As Boolean
		Get
			Return Me.isRefField
		End Get
	End Property
End Class
