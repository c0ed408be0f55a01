' Stand-in for Xceed's WPF toolkit TimePicker (not served by NuGet): a text box that holds a time
' of day, shown as a short time, with only the members CybeTo uses.
Namespace Xceed.Wpf.Toolkit

  Public Enum DateTimeFormat
    ShortTime
  End Enum

  Public Class TimePicker
    Inherits TextBox

    Private m_Value As DateTime?

    Public Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)

    Public Property Format As DateTimeFormat

    Public Property Value As DateTime?
      Get
        Return m_Value
      End Get
      Set(value As DateTime?)
        If Nullable.Equals(value, m_Value) Then Exit Property
        Dim OldValue As DateTime? = m_Value
        m_Value = value
        If Text <> Shown() Then Text = Shown()
        RaiseEvent ValueChanged(Me, New RoutedPropertyChangedEventArgs(Of Object)(OldValue, value))
      End Set
    End Property

    Private Function Shown() As String
      Return If(m_Value.HasValue, m_Value.Value.ToShortTimeString, String.Empty)
    End Function

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      Dim Time As DateTime
      If Text = Shown() Then Exit Sub
      ' Only the time of day is taken from the text; the date part stays the one already held.
      If DateTime.TryParse(Text, Time) Then
        Value = If(m_Value, Today).Date + Time.TimeOfDay
      End If
    End Sub

  End Class

End Namespace
