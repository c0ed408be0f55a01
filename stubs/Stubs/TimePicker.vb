' Stand-in for Xceed's WPF toolkit TimePicker (not served by NuGet): a text box that holds a time
' of day, shown in the chosen format, with only the members CybeTo uses.
Namespace Xceed.Wpf.Toolkit

  Public Enum DateTimeFormat
    ShortTime
    LongTime
  End Enum

  Public Class TimePicker
    Inherits TextBox

    Private m_Value As DateTime?
    Private m_Format As DateTimeFormat = DateTimeFormat.ShortTime

    Public Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)

    Public Property Format As DateTimeFormat
      Get
        Return m_Format
      End Get
      Set(value As DateTimeFormat)
        m_Format = value
        ShowValue()
      End Set
    End Property

    Public Property Value As DateTime?
      Get
        Return m_Value
      End Get
      Set(value As DateTime?)
        If Nullable.Equals(value, m_Value) Then Exit Property
        Dim OldValue As DateTime? = m_Value
        m_Value = value
        ShowValue()
        RaiseEvent ValueChanged(Me, New RoutedPropertyChangedEventArgs(Of Object)(OldValue, value))
      End Set
    End Property

    Private Function Shown() As String
      If Not m_Value.HasValue Then Return String.Empty
      Return If(m_Format = DateTimeFormat.ShortTime, m_Value.Value.ToShortTimeString, m_Value.Value.ToLongTimeString)
    End Function

    Private Sub ShowValue()
      If Text <> Shown() Then Text = Shown()
    End Sub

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
