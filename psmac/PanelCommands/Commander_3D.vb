' Builds a channel plate's cross-section outline from its millimetre sizes, converted to metres,
' adds it as a closed polyline on layer "_PSM_3D_MODEL_TEMP" and returns its ObjectId.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.milania.acad_function_net
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports System.Math

Namespace PanelCommands
Partial Public Class Commander


    Public Function acadnet_3d_kanal_Set_Plit_PP(ByRef Sec As psm_Universal_Sec) As ObjectId

        Dim oSec = Sec
        Dim H As Double = Sec.GetKanW(0) / 1000
        Dim DZ As Double = 0
        ' HP is the height of the lower w0-wide step; for example h0=100 and h1=300 give HP=0.2 m.
        ' It stays 0 when h0 is not positive.
        Dim HP As Double = IIf(oSec.GKanal.kHPER.h0 > 0, (oSec.GKanal.kHPER.h1 - oSec.GKanal.kHPER.h0) / 1000, 0)

        ' A positive h0 gives a stepped outline rising from DZ: w0 wide up to HP, then w1 wide up
        ' to h1. Dividing by 2000 halves each width, so the outline is centred on x=0.
        If oSec.GKanal.kHPER.h0 > 0 Then
            Dim L As New piket(-oSec.GKanal.kHPER.w0 / 2000, DZ) 'верх,лево
            L.Add(New piket(-oSec.GKanal.kHPER.w0 / 2000, DZ + HP))
            L.Add(New piket(-oSec.GKanal.kHPER.w1 / 2000, DZ + HP))
            L.Add(New piket(-oSec.GKanal.kHPER.w1 / 2000, DZ + oSec.GKanal.kHPER.h1 / 1000))
            L.Add(New piket(oSec.GKanal.kHPER.w1 / 2000, DZ + oSec.GKanal.kHPER.h1 / 1000))
            L.Add(New piket(oSec.GKanal.kHPER.w1 / 2000, DZ + HP))
            L.Add(New piket(oSec.GKanal.kHPER.w0 / 2000, DZ + HP))
            L.Add(New piket(oSec.GKanal.kHPER.w0 / 2000, DZ))
            ' Repeating the first vertex brings the path back to its start.
            L.Add(New piket(L.x, L.y))
            acadnet_3d_kanal_Set_Plit_PP = acadnet_add_polyLine2d_ID(L, True, False, "",
                                                   "_PSM_3D_MODEL_TEMP", 0)
        Else
            ' Otherwise the outline is a rectangle w1 wide that hangs from DZ down to -h1,
            ' starting and ending at the top centre.
            Dim L As New piket(0, DZ) 'верх,лево
            L.Add(New piket(oSec.GKanal.kHPER.w1 / 2000, DZ))
            L.Add(New piket(oSec.GKanal.kHPER.w1 / 2000, DZ - oSec.GKanal.kHPER.h1 / 1000))
            L.Add(New piket(-oSec.GKanal.kHPER.w1 / 2000, DZ - oSec.GKanal.kHPER.h1 / 1000))
            L.Add(New piket(-oSec.GKanal.kHPER.w1 / 2000, DZ))
            L.Add(New piket(0, DZ))
            acadnet_3d_kanal_Set_Plit_PP = acadnet_add_polyLine2d_ID(L, True, False, "",
                                                   "_PSM_3D_MODEL_TEMP", 0)
        End If


        oSec = Nothing

    End Function

End Class
End Namespace
