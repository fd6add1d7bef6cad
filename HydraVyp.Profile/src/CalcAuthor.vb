''' <summary>
''' Starts at 1, so an unset value of 0 matches no formula and the uniform-flow dispatchers return
''' 0.
''' </summary>
Public Enum CalcAuthor
    ''' <summary>
    ''' Manning, Strickler, Gauckler
    ''' </summary>
    ''' <remarks>Chezyho koeficient</remarks>
    Manning = 1

    ''' <summary>
    ''' Colebrook White
    ''' </summary>
    ''' <remarks>Koeficient trecich sil</remarks>
    Colebrook

    ''' <summary>
    ''' Pavlovski
    ''' </summary>
    ''' <remarks>Pavlovski</remarks>
    Pavlovski
End Enum
