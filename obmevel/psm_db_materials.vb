' Serializable data classes for a materials database: psmDataBase holds lists of psmDBCatalog
' objects and group names, while each catalog carries manufacturer, name and group text whose
' attributes give display labels to property editors.
Imports System.ComponentModel
Imports obmevel.psm_db_materials
Module psm_db_materials
    <Serializable()> Public Class psmDataBase
        ''' <summary>
        ''' Both lists start as Nothing until code assigns them.
        ''' </summary>
        Public Catalogs As List(Of psmDBCatalog)
        Public Groupes As List(Of String)

        Public Sub load_All()

        End Sub
    End Class
    <Serializable()> Public Class psmDBCatalog

        Private _Groupe As String

#Region "Свойства"
        <DisplayName("Производитель"), Description("Наименование производителя изделий")> Public Property Manufacture As String

        <Description("Наименование каталога изделий"), DisplayName("Наименование")> Public Property cName As String

        ''' <summary>
        ''' Grpupe reads and writes _Groupe unchecked, so Nothing or empty text passes through.
        ''' </summary>
        Public Property Grpupe As String
            Get
                Return _Groupe
            End Get
            Set(value As String)
                _Groupe = value
            End Set
        End Property

#End Region
    End Class
End Module
