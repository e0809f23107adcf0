' Small data holders and helpers for route processing. PamIzdelie keeps plan and profile marks,
' network types, material and a width bounded by its setter. Info_V and Privazka store positions
' with captions or heights, and DataMareialLotok accumulates material quantities. TRS_FUNC passes
' a string through GZipCompress in decompress mode and turns XML text into a Trasses object.
Imports obmevel.psm_knl.sys_prFilter
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psmPProject
Imports psm_u_data

Namespace psm_Kernel

Public Class PamIzdelie
    Private _MarkaPlan As String
    Private _MarkaProfil As String

    Public Sub New(ByVal _mPlan As String, ByVal _mProf As String, comms As List(Of String), ByVal mat As String, ByVal Sherh As Double)
        MarkaPlan = _mPlan
        MarkaProfil = _mProf
        typeComm = comms
        Me.Mater = mat
        ' The width goes through the Sherh setter, so an out-of-range value leaves the field at 0.
        Me.Sherh = Sherh
    End Sub
    Public Property MarkaPlan As String
        Get
            Return _MarkaPlan
        End Get
        Set(ByVal value As String)
            _MarkaPlan = value
        End Set
    End Property


    Public Property MarkaProfil As String
        Get
            Return _MarkaProfil
        End Get
        Set(ByVal value As String)
            _MarkaProfil = value


        End Set

    End Property
    Private _typeComm As List(Of String)
    Public Property typeComm As List(Of String)
        Get
            Return _typeComm
        End Get
        Set(value As List(Of String))
            _typeComm = value
        End Set
    End Property

    Private _Mater As String
    Public Property Mater As String
        Get
            Return _Mater
        End Get
        Set(value As String)
            _Mater = value
        End Set
    End Property
    Private _Sherh As Double
    Public Property Sherh As Double
        Get
            Return _Sherh
        End Get
        Set(value As Double)
            ' Values at or below 0 or above 100 are ignored, and the previous width is kept.
            If value <= 0 Or value > 100 Then
                Exit Property
            End If
            _Sherh = value
        End Set
    End Property

End Class

<Serializable()>
Public Class Info_V
    Public Sub New(ByVal p As piket, ByVal left As Boolean, ByVal up As Boolean, ByVal t1 As String, ByVal t2 As String, ByVal _uptxt As Boolean)
        Me.Left = left
        Me.Up = up
        Me.pos = p
        Me.txt1 = t1
        Me.txt2 = t2
        Me.Uptxt = _uptxt
    End Sub

    Public Left As Boolean
    Public Uptxt As Boolean
    Public Up As Boolean
    Public pos As piket
    Public txt1 As String
    Public txt2 As String

End Class

Public Class Privazka
    Dim posX As Double
    Dim H As Double

    Public Sub New(ByVal x As Double, ByVal _h As Double)
        posX = x
        H = _h
    End Sub


End Class

Public Structure DataMareialLotok
    Public v_beton, s_bimtum, v_suhsms, v_sheben, v_shebenPU, v_betonPU As Double
    Public Function MASSA_BUTUM() As Double
        Dim res As Double
        ' Returns s_bimtum times 2.2, rounded to 2 decimals, e.g. 10.5 gives 23.1.
        res = s_bimtum * 2.2
        Return Math.Round(res, 2)
    End Function

    Public Function BETON_ALL() As Double
        Return v_beton + v_betonPU
    End Function

    Public Function SHEBEN_ALL() As Double
        Return v_sheben + v_shebenPU
    End Function
    ''' <summary>
    ''' Each incoming quantity is rounded to 2 decimals before it is added, so 0.004 adds 0 each
    ''' time. Because this is a structure, calling Add on a copy leaves the original unchanged.
    ''' </summary>
    Public Sub Add(ByVal Data As DataMareialLotok)
        s_bimtum += Math.Round(Data.s_bimtum, 2)
        v_beton += Math.Round(Data.v_beton, 2)
        v_betonPU += Math.Round(Data.v_betonPU, 2)
        v_sheben += Math.Round(Data.v_sheben, 2)
        v_shebenPU += Math.Round(Data.v_shebenPU, 2)
        v_suhsms += Math.Round(Data.v_suhsms, 2)
    End Sub
End Structure


Public Module TRS_FUNC

    ''' <summary>
    ''' Any deserialization failure, such as malformed XML or a type mismatch, returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Public Function XmlToTrasses(ByVal xmlstr As String) As Trasses
        Dim t As Trasses = Nothing

        Try
            Dim ser As New Xml.Serialization.XmlSerializer(GetType(Trasses))
            Dim tr As New System.IO.StringReader(xmlstr)
            t = ser.Deserialize(tr)

        Catch ex As Exception

            Return Nothing
        End Try
        Return t

    End Function
    ''' <summary>
    ''' Nothing passes through as Nothing. Otherwise the string goes to the GZipCompress extension
    ''' in decompress mode with the 1251 code page.
    ''' </summary>
    Public Function from_ZIP(ByVal zipstr As String) As String
        Dim res As String = Nothing
        If zipstr IsNot Nothing Then
            res = zipstr.GZipCompress(IO.Compression.CompressionMode.Decompress, System.Text.Encoding.GetEncoding(1251))
        End If
        Return res
    End Function

End Module

End Namespace
