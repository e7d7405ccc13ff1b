' Turns step counts from several weighted sections into one overall Max and Value pair for a
' progress display. Sections holds the weights, and NextSection moves to the next section and adds
' its step count to a running total. SectionValue and Progress advance the steps inside the
' current section. Value gives each finished section its weight's share of the total and adds the
' current section's share scaled by its step fraction. With the initial empty weight list nothing
' advances and Value stays 0, so ResetIndicator or Sections must be called first.
Imports System.Windows

Public Class ProgressIndicator
	Private _sections As New List(Of Integer)
	Private _activeSection As Int32 = 0
	Private _maxSection As Int32 = 0
	Private _maxTotal As Int64 = 0
	Private _valueSection As Int32 = 0
	Public Function Clone() As ProgressIndicator
		' The clone copies the list reference, so both instances share one weights list.
		Return New ProgressIndicator With {._sections = Me._sections, ._activeSection = Me._activeSection, ._maxSection = Me._maxSection, ._valueSection = Me._valueSection, ._maxTotal = Me._maxTotal}
	End Function

	Friend Sub ResetIndicator()
		_sections = New List(Of Integer)
		_sections.Add(1)
		_activeSection = 0
		_maxSection = 0
		_valueSection = 0
		_maxTotal = 0
	End Sub

	Public WriteOnly Property Sections As List(Of Integer)
		Set(value As List(Of Integer))
			_sections = value
			_activeSection = 0
		End Set
	End Property

	Public Sub NextSection(value As Int32)
		If value < 0 Then
			value = 0
		End If
		If _activeSection < _sections.Count Then
			_activeSection += +1
			_valueSection = 0
			_maxSection = value
			_maxTotal += _maxSection
		ElseIf _sections.Count = 1 Then
			_activeSection = 1
			_valueSection = 0
			_maxSection = value
			_maxTotal = value
		End If
	End Sub

	Public ReadOnly Property Max As Int32
		Get
			If _activeSection < 1 Then _activeSection = 1
			Return System.Math.Round(MaximumSumOfAllSections)
		End Get
	End Property

	Public ReadOnly Property Value As Int32
		Get
			If _activeSection < 1 Then _activeSection = 1
			If SectionsSum <= 0 Then
				Return 0
			End If
			Dim _value As Double = 0
			For i As Int32 = 1 To _activeSection - 1
				' Example: weights {1, 3}, a total of 40 and active section 2 give 40*1/4 = 10 for
				' the finished first section. That share grows as later sections add to the total.
				_value += (CType(_maxTotal * _sections(i - 1), Double) / SectionsSum)
			Next i
			If _maxSection <= 0 Then
				Return CType(_value, Int32)
			Else
				_value += (_maxTotal * (CType(_sections(_activeSection - 1), Double) / SectionsSum)) * (CType(_valueSection, Double) / _maxSection)
				Return System.Math.Round(_value)
			End If
		End Get
	End Property

	Public WriteOnly Property SectionValue As Int32
		Set(value As Int32)
			' A negative value marks the section as complete; values above the section maximum are
			' ignored.
			If value < 0 Then
				_valueSection = _maxSection
				value = _valueSection
			End If
			If value <> _valueSection AndAlso value <= _maxSection Then
				_valueSection = value
			End If
			If _activeSection < 1 Then
				_activeSection = 1
			End If
		End Set
	End Property

	Public Sub Progress()
		If _activeSection < 1 Then
			_activeSection = 1
		End If
		If _valueSection < _maxSection Then
			_valueSection += 1
		End If
	End Sub

	Private ReadOnly Property SectionsSum As Int64
		Get
			Dim sumS As Int64
			For Each sect As Int32 In _sections
				sumS += sect
			Next sect
			Return sumS
		End Get
	End Property

	Private ReadOnly Property MaximumSumOfAllSections As Double
		Get
			Dim maxD As Double
			For i As Int32 = 1 To _sections.Count
				maxD += (CType(_maxTotal * _sections(i - 1), Double) / SectionsSum)
			Next i
			Return maxD
		End Get
	End Property
End Class
