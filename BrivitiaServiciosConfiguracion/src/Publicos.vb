' Fills a combo box with the values of an enum, each shown by its Description attribute text or
' else its member name. Members marked Browsable(False) are left out. The Type overload reads the
' enum's values, can sort them by member name, and hands the array to the Array overload. That
' overload builds key/value pairs and binds them to the combo.
Imports System.ComponentModel
Imports System.Reflection

Public Class Publicos
    Public Shared Sub CargaComboDesdeEnum(ByVal combo As Controles.ComboBox, ByVal valores As Type, Optional ByVal ordenar As Boolean = False, Optional ByVal valueAsString As Boolean = False)
        Dim ar As Array = [Enum].GetValues(valores)
        ' Sorts the values using their names as keys, so an enum declared {B = 0, A = 1} is listed
        ' as A then B.
        If ordenar Then System.Array.Sort([Enum].GetNames(valores), ar)
        CargaComboDesdeEnum(combo, ar, ordenar, valueAsString)
    End Sub
    Public Shared Sub CargaComboDesdeEnum(ByVal combo As Controles.ComboBox, ByVal enumArray As Array, Optional ByVal ordenar As Boolean = False, Optional ByVal valueAsString As Boolean = False)
        Dim Lista As New List(Of KeyValuePair(Of Object, String))
        ' Each element must be an enum value, since the loop variable is typed [Enum].
        For Each item As [Enum] In enumArray
            If CheckBrowsable(item) Then
                If valueAsString Then
                    ' With valueAsString the Key is the member name, so the combo's selected value
                    ' is a String rather than the enum value.
                    Lista.Add(New KeyValuePair(Of Object, String)(item.ToString, GetEnumString(item)))
                Else
                    Lista.Add(New KeyValuePair(Of Object, String)(item, GetEnumString(item)))
                End If
            End If
        Next
        combo.DataSource = Lista
        ' "Value" and "Key" are the property names of KeyValuePair, so the description is shown
        ' and the value or name is returned.
        combo.DisplayMember = "Value"
        combo.ValueMember = "Key"
    End Sub
    ''' <summary>
    ''' A member with no Browsable attribute counts as browsable.
    ''' </summary>
    Public Shared Function CheckBrowsable(ByVal value As [Enum]) As Boolean
        ' Expects a value whose ToString names a declared field, so GetField can find that member
        ' to read its attributes.
        Dim fi As FieldInfo = value.GetType.GetField(value.ToString)
        Dim attBr As BrowsableAttribute() = DirectCast(fi.GetCustomAttributes(GetType(BrowsableAttribute), False), BrowsableAttribute())
        If attBr Is Nothing OrElse attBr.Length <= 0 Then
            Return True
        Else
            Return attBr(0).Browsable
        End If
    End Function
    ''' <summary>
    ''' Returns the first Description attribute's text, falling back to the member name.
    ''' </summary>
    Public Shared Function GetEnumString(ByVal value As [Enum]) As String
        Dim fi As FieldInfo = value.GetType.GetField(value.ToString)
        Dim atts As DescriptionAttribute() = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
        If atts IsNot Nothing AndAlso atts.Length > 0 Then
            Return atts(0).Description
        Else
            Return value.ToString
        End If
    End Function
End Class
