Partial Public Class RigaClass

    ''' <summary>
    ''' The row's scaling: ParaDes1..4 hold its G1, O1, G2 and O2 (see
    ''' ECTCalibrationMethods.RicavaOggettiDescrittore_GetScala), so setting a scaling writes them.
    ''' </summary>
    Public Property Scaling As GallaNor.ScaleConverter
        Get
            Return New GallaNor.ScaleConverter(ParaDes1, ParaDes2, ParaDes3, ParaDes4)
        End Get
        Set(value As GallaNor.ScaleConverter)
            ParaDes1 = value.G1
            ParaDes2 = value.O1
            ParaDes3 = value.G2
            ParaDes4 = value.O2
        End Set
    End Property

    ''' <summary>
    ''' The scaling of the database channel that animates the row.
    ''' </summary>
    Public DtbScaling As GallaNor.ScaleConverter

    ''' <summary>
    ''' For a row that is not absolute the loader keeps the limit type in ParaDes1.
    ''' </summary>
    Public ReadOnly Property LimitType As Integer
        Get
            Return CInt(ParaDes1)
        End Get
    End Property

End Class
