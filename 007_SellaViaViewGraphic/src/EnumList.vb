''' <summary>
''' 하중 타입
''' </summary>
Public Enum LoadType
    ''' <summary>
    ''' Members take default values 0 and 1, so reordering changes any stored or compared number.
    ''' </summary>
    Load
    Moment
End Enum

''' <summary>
''' 모멘트 하중 타입
''' </summary>
Public Enum MomentLoadType
    V
    Mx
    My
End Enum

''' <summary>
''' 수직 정렬 설정
''' </summary>
Public Enum VerticalAlignment
    ''' <summary>
    ''' 아래쪽 정렬
    ''' </summary>
    Bottom
    ''' <summary>
    ''' 가운데 정렬
    ''' </summary>
    Center
    ''' <summary>
    ''' 위쪽 정렬
    ''' </summary>
    Top
End Enum

''' <summary>
''' 수평 정렬 설정
''' </summary>
Public Enum HorizontalAlignment
    ''' <summary>
    ''' 왼쪽 정렬
    ''' </summary>
    Left
    ''' <summary>
    ''' 가운데 정렬
    ''' </summary>
    Center
    ''' <summary>
    ''' 오른쪽 정렬
    ''' </summary>
    Right
End Enum

''' <summary>
''' Friend, so only code inside this assembly can choose between preview and print.
''' </summary>
Friend Enum PrintOrPreView
    PreView
    Print
End Enum
