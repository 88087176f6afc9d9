Imports System.ComponentModel
Imports Xunit

Public Class PublicosTests
    ''' <summary>
    ''' Each member tests one case: Rojo shows its Description text, Oculto is marked
    ''' Browsable(False) and must be left out, and Azul and Amarillo fall back to their own names.
    ''' </summary>
    Public Enum Colores
        <Description("Rojo vivo")> Rojo = 0
        Azul = 1
        <Browsable(False)> Oculto = 2
        Amarillo = 3
    End Enum

    ''' <summary>
    ''' Loads a throwaway combo and returns its DataSource list, which the test keeps using after
    ''' the combo is disposed; it also checks that the bindings are Value for display and Key for
    ''' the value.
    ''' </summary>
    Private Shared Function Cargado(ordenar As Boolean, valueAsString As Boolean) As List(Of KeyValuePair(Of Object, String))
        Using combo As New Controles.ComboBox
            Publicos.CargaComboDesdeEnum(combo, GetType(Colores), ordenar, valueAsString)
            Assert.Equal("Value", combo.DisplayMember)
            Assert.Equal("Key", combo.ValueMember)
            Return DirectCast(combo.DataSource, List(Of KeyValuePair(Of Object, String)))
        End Using
    End Function

    ''' <summary>
    ''' Cada miembro con su descripcion o su nombre, sin los Browsable(False); ordenar por
    ''' nombre; valueAsString da el nombre como valor.
    ''' </summary>
    <Fact>
    Public Sub CargaComboDesdeEnum()
        ' Creates controls, so it runs on the single HiloVentanas thread.
        HiloVentanas.Ejecutar(AddressOf CargaCombo)
    End Sub

    Private Sub CargaCombo()
        Dim lista = Cargado(False, False)
        ' Unsorted output keeps declaration order without Oculto, and with valueAsString False
        ' each Key is the enum value itself.
        Assert.Equal({"Rojo vivo", "Azul", "Amarillo"}, lista.Select(Function(x) x.Value).ToArray())
        Assert.Equal(Colores.Azul, lista(1).Key)

        ' Sorted output with valueAsString True gives "Amarillo" < "Azul" < "Rojo vivo" for the
        ' display text, and the Keys are member names, so the last Key is "Rojo", not the
        ' description.
        Dim ordenada = Cargado(True, True)
        Assert.Equal({"Amarillo", "Azul", "Rojo vivo"}, ordenada.Select(Function(x) x.Value).ToArray())
        Assert.Equal({"Amarillo", "Azul", "Rojo"}, ordenada.Select(Function(x) x.Key).ToArray())

        Using combo As New Controles.ComboBox
            ' The overload that takes explicit members still drops the Browsable(False) one,
            ' leaving only Amarillo.
            Publicos.CargaComboDesdeEnum(combo, New [Enum]() {Colores.Oculto, Colores.Amarillo})
            Assert.Equal("Amarillo", DirectCast(combo.DataSource, List(Of KeyValuePair(Of Object, String))).Single().Value)
        End Using
    End Sub
End Class
