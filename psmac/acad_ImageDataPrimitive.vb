Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Holds one drawing element with its hatch, colour, and the rotate, move and scale steps applied
''' for rendering.
''' </summary>
Public Class acad_ImageDataPrimitive
    Public Ent As Entity
    Public LayerName As String
    Public horModeText As TextHorizontalMode
    Public verModeText As TextVerticalMode
    Public isAppend As Boolean
    Public HatchEnt As Hatch
    Public HatchLayerName As String = "0" 'Слой, на котором должен располагаться Hatch
    Public RotateMake As Double = 0  'На сколько сделан поворот для рендера
    Public BasePntRotate As piket 'Точка, относительно которой был сделан этот поворот
    Public MovePnt As piket 'Куда перенесли
    Public ScaleVal As Double = 0  'Коэф. масштабирования, когда уже сделали перемещение
    Public ColorIndex As Integer
    ''' <summary>
    ''' Linked line element of the same type; stays Nothing unless assigned.
    ''' </summary>
    Public ImgLineObj As acad_ImageDataPrimitive
    Public typeArrow_MLeader As String = ""
End Class
