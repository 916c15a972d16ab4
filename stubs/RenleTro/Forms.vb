' Stand-in for the maker's forms library (RenleTro.Windows.Forms) and its Util helpers: a validator
' that checks registered text boxes as they change and on demand, and shows a failing box's message
' beside it.
Imports System.Net
Imports System.Windows.Forms

Namespace RenleTro.Windows.Forms

    Public Class FormValidator
        Public Event ControlValidated(Ctl As Control, IsValid As Boolean)

        Private ReadOnly mRules As New List(Of KeyValuePair(Of TextBox, Func(Of Boolean)))
        Private ReadOnly mErrors As New ErrorProvider()

        ''' <summary>The first control that failed the last ValidateForm, or Nothing.</summary>
        Public ReadOnly Property FirstInvalidControl As Control

        Public Sub RegisterTextBox(Txt As TextBox, Value As String, FieldName As String, Required As Boolean)
            Register(Txt, Value, Function() Not Required OrElse Txt.Text.Trim().Length > 0, FieldName & " is required.")
        End Sub

        Public Sub RegisterTextBox(Txt As TextBox, Value As String, Validator As Func(Of Control, Boolean), Required As Boolean)
            Register(Txt, Value, Function() (Not Required OrElse Txt.Text.Trim().Length > 0) AndAlso Validator(Txt), "This value is not valid.")
        End Sub

        Public Sub RegisterTextBoxForIPAddress(Txt As TextBox, Value As String)
            Dim Address As IPAddress = Nothing
            Register(Txt, Value, Function() Txt.Text.Trim().Split("."c).Length = 4 AndAlso IPAddress.TryParse(Txt.Text.Trim(), Address), "Enter an IP address such as 192.168.1.20.")
        End Sub

        ''' <summary>A whole number of at least MinValue (above it when not MinInclusive); empty only when not Required.</summary>
        Public Sub RegisterTextBoxForIntegerValueInRange(Txt As TextBox, Value As Long, Optional MinValue As Long = Long.MinValue, Optional MinInclusive As Boolean = True, Optional Required As Boolean = True)
            Register(Txt, Value.ToString(), Function()
                                                Dim Number As Long
                                                If Txt.Text.Trim().Length = 0 Then Return Not Required
                                                Return Long.TryParse(Txt.Text.Trim(), Number) AndAlso (Number > MinValue OrElse (MinInclusive AndAlso Number = MinValue))
                                            End Function, "Enter a whole number" & If(MinValue = Long.MinValue, ".", If(MinInclusive, " of at least ", " above ") & MinValue & "."))
        End Sub

        ''' <summary>Sets the box's value; then each change, and ValidateForm, checks it and shows or clears its message.</summary>
        Private Sub Register(Txt As TextBox, Value As String, Rule As Func(Of Boolean), Message As String)
            Txt.Text = Value
            Dim Check As Func(Of Boolean) = Function()
                                                Dim Valid As Boolean = Rule()
                                                mErrors.SetError(Txt, If(Valid, "", Message))
                                                Return Valid
                                            End Function
            mRules.Add(New KeyValuePair(Of TextBox, Func(Of Boolean))(Txt, Check))
            AddHandler Txt.TextChanged, Sub() RaiseEvent ControlValidated(Txt, Check())
        End Sub

        Public Function ValidateForm() As Boolean
            _FirstInvalidControl = mRules.Where(Function(r) Not r.Value.Invoke()).Select(Function(r) r.Key).ToList().FirstOrDefault()
            RaiseEvent ControlValidated(_FirstInvalidControl, _FirstInvalidControl Is Nothing)
            Return _FirstInvalidControl Is Nothing
        End Function
    End Class

End Namespace

Namespace RenleTro

    Public NotInheritable Class Util
        Public Shared Function IsNotNullOrEmpty(Value As String) As Boolean
            Return Not String.IsNullOrEmpty(Value)
        End Function
    End Class

End Namespace
