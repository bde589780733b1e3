Option Explicit On
Option Strict On

Imports System.Data

''' <summary>
''' Converts data tables and data sets to XML text and loads XML text back into a table, writing
''' each field as an attribute by default.
''' </summary>
Public Class RenvenixTableXML

#Region " Funciones de parseo de XML "

    ''' <summary>
    ''' Pasa de XML y lo carga en el DataTable suministrado
    ''' </summary>
    ''' <param name="dtDato"></param>
    ''' <param name="DatoXML"></param>
    ''' <param name="CampoNull"></param>
    ''' <param name="ColAtributo"></param>
    ''' <remarks></remarks>
    Public Sub XMLDataTable(ByRef dtDato As DataTable, ByVal DatoXML As String, _
                            Optional ByVal CampoNull As Boolean = True, _
                            Optional ByVal ColAtributo As Boolean = True)
        Dim dsDs As New DataSet
        Dim dtTabla As DataTable

        ' Works on a copy so the caller's table keeps its column mappings. The loaded result is
        ' handed back by replacing the caller's reference, so other references to the old table
        ' keep the old data.
        dtTabla = dtDato.Copy

        ''Definimos todos los campos como atributos, para el reader
        If ColAtributo Then DataTableAtributo(dtTabla, True)

        dsDs.Tables.Add(dtTabla)

        Dim tr As New System.IO.StringReader(DatoXML)
        ' Rows load into dtTabla only when the XML element names match its table name.
        dsDs.ReadXml(tr, System.Data.XmlReadMode.ReadSchema)

        dtDato = dtTabla.Copy

        If CampoNull = False Then
            ' Columns are dropped by looking at the first row only, and they disappear for every
            ' row.
            dtDato = BorrarCampoNULL(dtDato)
        End If

    End Sub

    ''' <summary>
    ''' Pasa de DataSet a XML y devuelve el texto
    ''' </summary>
    ''' <param name="dsDato"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DataSetXML(ByVal dsDato As DataSet, ByVal NombreDs As String) As String
        Dim dcColumna As DataColumn
        Dim dtTabla As DataTable

        ' Renames the data set passed in and leaves all its columns mapped as attributes after the
        ' call.
        dsDato.DataSetName = NombreDs
        For Each dtTabla In dsDato.Tables
            ''establecemos campo como atributo
            For Each dcColumna In dtTabla.Columns
                dcColumna.ColumnMapping = System.Data.MappingType.Attribute
            Next
        Next

        Return dsDato.GetXml
    End Function

    ''' <summary>
    ''' Pasa de DataTable a XML y devuelve el texto
    ''' </summary>
    ''' <param name="dtDato"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DataTableXML(ByVal dtDato As DataTable, ByVal NombreDs As String, _
                                 Optional ByVal ColAtributo As Boolean = True) As String
        Dim dsDs As New DataSet
        Dim dtTabla As DataTable

        dsDs.DataSetName = NombreDs

        ' A table can belong to only one data set, so a copy is added instead of the caller's
        ' table.
        dtTabla = dtDato.Copy

        ''establecemos campo como atributo
        If ColAtributo Then DataTableAtributo(dtTabla, True)

        dsDs.Tables.Add(dtTabla)


        Return dsDs.GetXml

    End Function

    ''' <summary>
    ''' Pasa de una datarow a XML filtrando los campos que se especifiquen 
    ''' </summary>
    ''' <param name="drDato"></param>
    ''' <param name="dtDato"></param>
    ''' <param name="ColAtributo"></param>
    ''' <returns></returns>
    ''' <remarks>Hará uso de la función DataTableXML</remarks>
    Public Function DataTableXML(ByVal drDato As DataRow, ByVal dtDato As DataTable, _
                                 ByVal NombreDs As String, _
                                 Optional ByVal ColAtributo As Boolean = True) As String
        Dim dcColumna As DataColumn
        Dim drFila As DataRow
        Dim dsDs As New DataSet
        Dim dtTabla As DataTable

        ' Clone copies only the structure. Columns of the row's table that are not named in dtDato
        ' stay empty. For example, if dtDato has A and C and the row has A and B, the XML carries
        ' A and leaves B empty.
        dtTabla = drDato.Table.Clone

        drFila = dtTabla.NewRow

        For Each dcColumna In dtDato.Columns
            If drDato.Table.Columns.Contains(dcColumna.ColumnName) Then
                drFila(dcColumna.ColumnName) = drDato.Item(dcColumna.ColumnName)
            End If
        Next

        dtTabla.Rows.Add(drFila)

        Return DataTableXML(dtTabla, NombreDs, ColAtributo)

    End Function

    ''' <summary>
    ''' Removes every column whose first-row value is null. A table with no rows or no columns is
    ''' returned as it is. The index advances only when nothing is removed, because a removal shifts
    ''' the next column into the same position. For example, with A null, B set and C null, A is
    ''' removed, then B is kept, then C is removed, and the loop stops at index 1 with 1 column
    ''' left.
    ''' </summary>
    Private Function BorrarCampoNULL(ByVal dtDato As DataTable) As DataTable
        Dim intColumna As Integer

        Do While dtDato.Rows.Count > 0 AndAlso intColumna < dtDato.Columns.Count
            If dtDato.Rows(0).IsNull(dtDato.Columns(intColumna).ColumnName) Then
                dtDato.Columns.Remove(dtDato.Columns(intColumna).ColumnName)
            Else
                intColumna += 1
            End If
        Loop

        Return dtDato

    End Function

    ''' <summary>
    ''' Define los campos como atributos o como elementos independientes para 
    ''' su parseo a XML
    ''' </summary>
    ''' <param name="dtDato"></param>
    ''' <param name="Atributo"></param>
    ''' <remarks></remarks>
    Public Sub DataTableAtributo(ByRef dtDato As DataTable, ByVal Atributo As Boolean)
        Dim dcColumna As DataColumn

        For Each dcColumna In dtDato.Columns
            If Atributo Then
                dcColumna.ColumnMapping = System.Data.MappingType.Attribute
            Else
                dcColumna.ColumnMapping = System.Data.MappingType.Element
            End If
        Next

    End Sub

#End Region

End Class
