''' <summary>
''' Checks conversion between DataTables and XML. A table, a DataSet or a single filtered row is
''' written as XML, with columns as attributes or as elements, and XML is loaded back into an empty
''' copy of a table's schema.
''' </summary>
Public Class RenvenixTableXMLTest

    Private TablaXML As New RenvenixTableXML

    ''' <summary>
    ''' Column B is left null in the only row, so each case shows how nulls are handled.
    ''' </summary>
    Private Function Tabla() As DataTable
        Dim dtTabla As New DataTable("Fila")
        dtTabla.Columns.Add("A") : dtTabla.Columns.Add("B") : dtTabla.Columns.Add("C")
        dtTabla.Rows.Add("1", Nothing, "3")
        Return dtTabla
    End Function

    <Fact>
    Public Sub PasaTablaYDataSetAXML()
        Assert.Contains("<Datos>", TablaXML.DataTableXML(Tabla(), "Datos"))
        ' By default columns become attributes and the null B is left out; False writes them as
        ' elements.
        Assert.Contains("<Fila A=""1"" C=""3"" />", TablaXML.DataTableXML(Tabla(), "Datos"))
        Assert.Contains("<A>1</A>", TablaXML.DataTableXML(Tabla(), "Datos", False))

        Dim dsDatos As New DataSet
        dsDatos.Tables.Add(Tabla())
        Assert.Contains("<Fila A=""1"" C=""3"" />", TablaXML.DataSetXML(dsDatos, "Juego"))
        ' DataSetXML renames the DataSet to the root name.
        Assert.Equal("Juego", dsDatos.DataSetName)

        Dim dtTabla As DataTable = Tabla()
        TablaXML.DataTableAtributo(dtTabla, False)
        Assert.Equal(MappingType.Element, dtTabla.Columns("A").ColumnMapping)
    End Sub

    <Fact>
    Public Sub PasaUnaFilaFiltrandoCampos()
        Dim dtFiltro As New DataTable
        dtFiltro.Columns.Add("C") : dtFiltro.Columns.Add("Z")
        ' Only columns named in the filter table are written; Z, which the row lacks, is skipped.
        Assert.Contains("<Fila C=""3"" />", TablaXML.DataTableXML(Tabla().Rows(0), dtFiltro, "Datos"))
    End Sub

    <Fact>
    Public Sub CargaXMLEnUnaTabla()
        Dim dtTabla As DataTable = Tabla().Clone
        TablaXML.XMLDataTable(dtTabla, TablaXML.DataTableXML(Tabla(), "Datos"))
        Assert.Equal(1, dtTabla.Rows.Count)
        Assert.Equal("3", dtTabla.Rows(0)("C"))
        Assert.Equal(3, dtTabla.Columns.Count)

        Dim dtSinNulos As DataTable = Tabla().Clone
        ' With both flags False, column B, absent from every loaded row, is dropped from the
        ' table.
        TablaXML.XMLDataTable(dtSinNulos, TablaXML.DataTableXML(Tabla(), "Datos", False), False, False)
        Assert.Equal(New String() {"A", "C"}, dtSinNulos.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))

        Dim dtVacia As DataTable = Tabla().Clone
        ' An empty root loads no rows and leaves the columns in place.
        TablaXML.XMLDataTable(dtVacia, "<Datos />", False)
        Assert.Equal(0, dtVacia.Rows.Count)
        Assert.Equal(3, dtVacia.Columns.Count)
    End Sub

End Class
