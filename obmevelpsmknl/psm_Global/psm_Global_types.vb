Imports obmevel.psm_knl.psm_Kernel

Namespace psm_Global

    ''' <summary>A band of the profile between two points filled with one brush.</summary>
    Public Class RegionColor
        Public pz As PointF()
        Public aBrush As Brush
        Public Sub New(ByVal points As PointF(), ByVal brush As Brush)
            pz = points
            aBrush = brush
        End Sub
    End Class

    ''' <summary>
    ''' A pair of branch tees of a pre-insulated network: Trn1 on the master
    ''' route and Trn2 on the slave route, the branch place X0 on the master profile and the
    ''' plan points on each side of the tee.
    ''' </summary>
    Public Class ParaTrn
        Public Trn1 As Troinik_otvetvlenie
        Public Trn2 As Troinik_otvetvlenie
        Public trsMaster As Trassa
        Public trsSlave As Trassa
        Public X0 As Double
        Public pos_Left_1 As piket
        Public pos_Left_2 As piket
        Public pos_Right_1 As piket
        Public pos_Right_2 As piket
        Public Plan_Axe_Position As piket
    End Class

    ''' <summary>Heights of a route read from a 3D polyline: trsHandle is the handle of the route's axis.</summary>
    Public Class Trsinfo
        Public trsHandle As String
        Public p3d As piket
        Public Sub New(ByVal handle As String, ByVal points As piket)
            trsHandle = handle
            p3d = points
        End Sub
    End Class

    ''' <summary>
    ''' One cell of the spatial index of the plan: its corner pos and what lies in it: points
    ''' (e existing, p project), triangles (e terrain, p cover, g geology, i drainage layers) and
    ''' networks (e existing, p project, s neighbouring plans).
    ''' </summary>
    Public Class LocalRect
        Public pos As piket
        Public ePks As New arrPikets
        Public pPks As New arrPikets
        Public pPnt As New arrPikets
        Public eTrg As New arrPikets
        Public pTrg As New arrPikets
        Public gTrg As New arrPikets
        Public iTrg As New arrPikets
        Public eCmm As New Communics
        Public pCmm As New Communics
        Public sCmm As New Communics
        Public Sub New(ByVal corner As piket)
            pos = corner
        End Sub
    End Class

    ''' <summary>Area of the terrain faces of one level band.</summary>
    Public Class info_zem
        Public Area As Double
        Public BaseOtm As Double
    End Class

    ''' <summary>What a picked drawing object is: its layer, kind and block name.</summary>
    Public Class prim_info
        Public Layer As String = ""
        Public TypeObj As String = ""
        Public BlkName As String = ""
    End Class

    ''' <summary>Parameters handed to a background insertion: its text box, progress bar, document and dialog.</summary>
    Public Class ParamTH
        Public TXT As TextBox
        Public PRC As ProgressBar
        Public acadDoc As Object
        Public FrmDia As Form
    End Class

    ''' <summary>Count of the objects of one layer found in a selection, at position index of the list.</summary>
    Public Structure IndexCount
        Public index As Integer
        Public Count As Integer
        Public NameSloy As String
    End Structure

    ''' <summary>A group of typical solutions of the construction catalogue.</summary>
    Public Class Groupe
        Public Name As String
        Public SubList As New List(Of Solution)
        Public Sub New(ByVal GName As String)
            Name = GName
        End Sub
    End Class

    ''' <summary>A typical solution: its name and its materials.</summary>
    Public Class Solution
        Public Name As String
        Public materts As List(Of Colodec_Izdelie)
        Public Sub New(ByVal SName As String, ByVal maters As List(Of Colodec_Izdelie))
            Name = SName
            materts = maters
        End Sub
    End Class

    ''' <summary>Layers, blocks and attributes chosen in the data wizard.</summary>
    Public Class Result_Data
        Public Sloys As New List(Of String)
        Public Blocks As New List(Of String)
        Public Attribs As New List(Of String)
    End Class

    ''' <summary>Kind of a surface: ELM is the existing terrain.</summary>
    Public Enum povType_
        povType_ELM
    End Enum

End Namespace
