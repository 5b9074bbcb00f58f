' Holds four read-only display flags, one each for category, timer, correct-answer-only and
' correct-answer-after display. Each field defaults to True, but the only constructor assigns all
' four from its arguments, so those defaults never reach a caller.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Data.SqlTypes
Public Class ViewOption
	Private _ShowCategory As Boolean = True
	Private _ShowTimer As Boolean = True
	Private _ShowCorrectAnswerOnly As Boolean = True
	Private _ShowCorrectAnswerAfter As Boolean = True
	Public ReadOnly Property ShowCategory() As Boolean
		Get
			Return _ShowCategory
		End Get
	End Property
	Public ReadOnly Property ShowTimer() As Boolean
		Get
			Return _ShowTimer
		End Get
	End Property
	Public ReadOnly Property ShowCorrectAnswerOnly() As Boolean
		Get
			Return _ShowCorrectAnswerOnly
		End Get
	End Property
	Public ReadOnly Property ShowCorrectAnswerAfter() As Boolean
		Get
			Return _ShowCorrectAnswerAfter
		End Get
	End Property
	''' <summary>
	''' The arguments map to the fields by position, and since all four are Boolean, a swapped pair
	''' still compiles, so callers must keep this order.
	''' </summary>
	Public Sub New(ByVal ShowCategory As Boolean, ByVal ShowTimer As Boolean, ByVal ShowCorrectAnswerOnly As Boolean, ByVal ShowCorrectAnswerAfter As Boolean)
		_ShowCategory = ShowCategory
		_ShowTimer = ShowTimer
		_ShowCorrectAnswerOnly = ShowCorrectAnswerOnly
		_ShowCorrectAnswerAfter = ShowCorrectAnswerAfter
	End Sub

End Class
