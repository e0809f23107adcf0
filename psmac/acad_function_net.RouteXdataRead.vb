' Fills a route object's properties from the extended entity data attached to a drawing object,
' then passes it to a second load step. The single function works out the entity handle, reads the
' data record through acadnet_primitive_read_Xdata under a fixed application name, and maps each
' position of the returned array onto a property. From index 19 on, each position is guarded by an
' array-length check, so a shorter record leaves those properties untouched. Positions 11–18 and
' 60–71 mostly fall back to defaults when reading or converting fails.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_dc.psm_DC
Imports obmevel.milania.milaNia
Imports obmevel.psm_intf.psm_interface

Imports psm_ac.acad_function_net
Imports psm_ac.acad_Xdata_net

Imports obmevel.psm_atm.atm_Math

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports psm_intf
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.GraphicsInterface

Imports System.Windows.Forms
Imports psm_knl.acal_IO

Partial Public Class acad_function_net

#Region "Somethink about Entity:"

    ''' <summary>
    ''' Returns False when the route is Nothing, when the Xdata read fails, or when any assignment
    ''' outside its own Try throws. In that last case, properties set before the failure keep their
    ''' new values. H and db are passed straight on to the reader.
    ''' </summary>
    Public Shared Function acadnet_Trassa_GetXdata(ByRef _trs As Trassa, Optional ByVal H As String = "", Optional db As Database = Nothing) As Boolean
        ' Wrapping the single argument in a one-element array means the loop body runs at most
        ' once. So c is still 0 when the application name is chosen, and ПР.СЕТЬ is the name used.
        Dim trs As Trassa() = {_trs}
        Dim c As Integer = 0
        For Each _tr As Trassa In trs
            If Not _tr Is Nothing Then
                ' With no handle given, the route's AXE ID is used. If reading it throws, the
                ' exception is ignored and H keeps its passed value.
                If H = "" Then
                    Try
                        H = _tr.AXE.ID
                    Catch ex As Exception

                    End Try
                End If
                Dim rb As Object = Nothing
                Try
                    Dim appName As String = IIf(c = 0, "ПР.СЕТЬ", "ПР.СЕТЬ2")
                    c += 1
                    ' rb is filled by reference. A failed read returns False before any property
                    ' is changed.
                    If Not acadnet_primitive_read_Xdata(H, rb, appName, db) Then Return False

                    ' Position 0 is never read, so fields start at index 1. These ten assignments
                    ' rely on implicit conversion from Object. A missing position or an
                    ' unconvertible value here jumps to the outer Catch and returns False.
                    _tr.InvertMake = rb(1)
                    _tr.TrassaPiket.x = rb(2)
                    _tr.TrassaPiket.y = rb(3)
                    _tr.GlobalDia = rb(4)
                    _tr.TypeComm = rb(5)
                    _tr._UGor = rb(6)
                    _tr.masx = rb(7)
                    _tr._Uklon = rb(8)
                    _tr.OutShapka = rb(9)
                    _tr.ShapkaName = rb(10)
                    ' From index 11 to 18 each read has its own Try. An index past the end of a
                    ' short array, or a bad conversion, throws, and the default in the Catch is
                    ' stored instead, so the function still succeeds.
                    Try
                        _tr.SetEdit = rb(11)
                    Catch ex As Exception
                        _tr.SetEdit = 1
                    End Try
                    Try
                        _tr.ZakName = rb(12)
                    Catch ex As Exception
                        _tr.ZakName = ""
                    End Try
                    Try
                        _tr.AutoUpdate = rb(13)
                    Catch ex As Exception
                        _tr.AutoUpdate = "Обновлять автоматически (при каждом изменении сети)"
                    End Try
                    Try
                        _tr.flLastEdit = rb(14)
                    Catch ex As Exception
                        _tr.flLastEdit = ""
                    End Try
                    Try
                        _tr.AutorName = rb(15)
                    Catch ex As Exception
                        _tr.AutorName = ""
                    End Try
                    Try
                        ' Unlike its neighbours, a failure here keeps the previous
                        ' PublicLastDateTime rather than assigning a default.
                        _tr.PublicLastDateTime = rb(16)
                    Catch ex As Exception

                    End Try
                    Try
                        _tr.PublicFile = rb(17)
                    Catch ex As Exception
                        _tr.PublicFile = "нет данных"
                    End Try
                    Try
                        _tr.masy = rb(18)
                    Catch ex As Exception
                        _tr.masy = "100"
                    End Try

                    ' From here on, each field is read only when the array is long enough. For
                    ' example, with rb.Length = 22, indices 19–21 are read and every field mapped
                    ' from 22 upward keeps the value it had.
                    If rb.Length > 19 Then _tr.HStartEx = rb(19)
                    If rb.Length > 20 Then _tr.HEndEx = rb(20)
                    If rb.Length > 21 Then _tr.Suff = rb(21)

                    If rb.Length > 22 Then _tr.NameGroupe = rb(22)
                    If rb.Length > 23 Then _tr.VirtualAXE = rb(23)
                    If rb.Length > 24 Then _tr.virtualZemHandleObj = rb(24)
                    If rb.Length > 25 Then _tr.posID = rb(25)

                    ' Indices 26–32 are read only for GNB routes. For other routes these positions
                    ' are skipped even if present.
                    If _tr.IsGNB Then
                        ' The picket needs both 26 and 27, hence the test Length > 27.
                        If rb.Length > 27 Then _tr.gnbPiket = New piket(rb(26), rb(27), Nothing, Nothing, Nothing, Nothing, "", False)
                        If rb.Length > 28 Then _tr.GNBStartUklon = rb(28)
                        If rb.Length > 29 Then _tr.gnbGlobalDia = rb(29)
                        If rb.Length > 30 Then _tr._GNBHag = rb(30)
                        If rb.Length > 31 Then _tr._GNB_DFut = rb(31)
                        If rb.Length > 32 Then _tr._GNB_USTAVKA = rb(32)
                    End If
                    If rb.Length > 33 Then _tr.INDEX_PIK = rb(33)
                    ' ListIndex is the one optional field reset when absent: -1 marks that index
                    ' 34 was not in the record.
                    If rb.Length > 34 Then _tr.ListIndex = rb(34) Else _tr.ListIndex = -1
                    If rb.Length > 35 Then _tr.Type_Otm = rb(35)
                    If rb.Length > 36 Then _tr.Arch_Settings = rb(36)
                    ' Index 37 is not read; the next field comes from 38.
                    If rb.Length > 38 Then _tr.dobavkaLEN = rb(38)
                    If rb.Length > 39 Then _tr.peresLock = rb(39)
                    If rb.Length > 40 Then _tr.Zaglushka = rb(40)
                    If rb.Length > 41 Then _tr.type_Connect = rb(41)
                    If rb.Length > 42 Then _tr.GNB_CCount = rb(42)
                    If rb.Length > 43 Then _tr.HZalojenieControl = rb(43)
                    If rb.Length > 44 Then _tr.Start_Num_Ugol = rb(44)
                    If rb.Length > 45 Then _tr.GrName = rb(45)
                    ' A new pos_Data bound to this route replaces any existing one whenever index
                    ' 46 is present.
                    If rb.Length > 46 Then
                        _tr.posData = New pos_Data(_tr)
                        _tr.posData.posName = rb(46)
                    End If
                    If rb.Length > 47 AndAlso Not _tr.posData Is Nothing Then
                        _tr.posData.IndexToList = rb(47)
                    End If
                    ' The trench block reads 48–54 together and needs Length > 54. That also
                    ' implies Length > 46, so posData was just created above and is not Nothing
                    ' here. With Length between 48 and 54, none of these fields are set.
                    If rb.Length > 54 Then
                        _tr.posData.Transhea.IsKotlovan = rb(48)
                        _tr.posData.Transhea.IsOtkos = rb(49)
                        ' Only posHeight is converted explicitly with CDbl. A value that cannot
                        ' become Double throws to the outer Catch.
                        _tr.posData.Transhea.posHeight = CDbl(rb(50))
                        _tr.posData.Transhea.posW1 = rb(51)
                        _tr.posData.Transhea.posW2 = rb(52)
                        _tr.posData.Transhea.posWniz = rb(53)
                        _tr.posData.Transhea.Zaraza = rb(54)
                    End If
                    If rb.Length > 55 Then _tr.PikOutMode = rb(55)

                    If rb.Length > 56 Then _tr.IDKontur = rb(56)
                    If rb.Length > 57 Then _tr.WorkR = rb(57)


                    If rb.Length > 58 Then _tr.SelectorT = rb(58)
                    If rb.Length > 59 Then _tr.SolutionName = rb(59)

                    ' Indices 60–71 combine both guards: a field is skipped if the array is too
                    ' short, and given a default if present but not assignable.
                    If rb.Length > 60 Then
                        Try
                            _tr.gnbUklon = rb(60)
                        Catch ex As Exception
                            _tr.gnbUklon = 0
                        End Try
                    End If
                    If rb.Length > 61 Then
                        Try
                            _tr.StartPiket_IDTrassa = rb(61)
                        Catch ex As Exception
                            _tr.StartPiket_IDTrassa = ""
                        End Try
                    End If
                    If rb.Length > 62 Then
                        Try
                            _tr.TrbCountSec = rb(62)
                        Catch ex As Exception
                            _tr.TrbCountSec = 1
                        End Try
                    End If

                    If rb.Length > 63 Then
                        Try
                            _tr.gnbtCount = rb(63)
                        Catch ex As Exception
                            _tr.gnbtCount = 1
                        End Try
                    End If
                    If rb.Length > 64 Then
                        Try
                            _tr.GNB_DPackTrb = rb(64)
                        Catch ex As Exception
                            _tr.GNB_DPackTrb = 0
                        End Try
                    End If
                    If rb.Length > 65 Then
                        Try
                            _tr.gnbTrbMater = rb(65)
                        Catch ex As Exception
                            _tr.gnbTrbMater = ""
                        End Try
                    End If

                    If rb.Length > 66 Then
                        Try
                            _tr.gnbOneTrbDia = rb(66)
                        Catch ex As Exception
                            _tr.gnbOneTrbDia = 0
                        End Try
                    End If

                    If rb.Length > 67 Then
                        Try
                            _tr.gnbFutMater = rb(67)
                        Catch ex As Exception
                            _tr.gnbFutMater = ""
                        End Try
                    End If

                    If rb.Length > 68 Then
                        Try
                            _tr.gnbStenkaTrb = rb(68)
                        Catch ex As Exception
                            _tr.gnbStenkaTrb = "0"
                        End Try
                    End If

                    If rb.Length > 69 Then
                        Try
                            _tr.gnbStenkaFutl = rb(69)
                        Catch ex As Exception
                            _tr.gnbStenkaFutl = "0"
                        End Try
                    End If
                    If rb.Length > 70 Then
                        Try
                            _tr.DeveloperOrg = rb(70)
                        Catch ex As Exception
                            _tr.DeveloperOrg = "нет данных"
                        End Try
                    End If
                    If rb.Length > 71 Then
                        Try
                            _tr._MaxZemVal = rb(71)
                        Catch ex As Exception
                            _tr._MaxZemVal = 0
                        End Try
                    End If
                    ' Runs only after every Xdata field has been applied, passing the same route
                    ' and database.
                    acadnet_XRecord_defaultSec_load(_tr, db)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If


        Next
        ' Reached only when the route passed in is Nothing.
        Return False
    End Function

#End Region

End Class
