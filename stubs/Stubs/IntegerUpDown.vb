' Stand-in for Xceed's WPF toolkit IntegerUpDown (not served by NuGet): a text box that holds a
' whole number between Minimum and Maximum, with only the members CybeTo uses.
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Namespace Xceed.Wpf.Toolkit

  Public Class IntegerUpDown
    Inherits TextBox

    Private m_Value As Integer?

    Public Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)

    Public Property Minimum As Integer?
    Public Property Maximum As Integer?

    Public Property Value As Integer?
      Get
        Return m_Value
      End Get
      Set(value As Integer?)
        If value.HasValue AndAlso Minimum.HasValue Then value = Math.Max(value.Value, Minimum.Value)
        If value.HasValue AndAlso Maximum.HasValue Then value = Math.Min(value.Value, Maximum.Value)
        If Nullable.Equals(value, m_Value) Then Exit Property
        Dim OldValue As Integer? = m_Value
        m_Value = value
        If Text <> CStr(If(value, "")) Then Text = CStr(If(value, ""))
        RaiseEvent ValueChanged(Me, New RoutedPropertyChangedEventArgs(Of Object)(OldValue, value))
      End Set
    End Property

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      Dim Number As Integer
      If Integer.TryParse(Text, Number) Then Value = Number
    End Sub

  End Class

End Namespace
