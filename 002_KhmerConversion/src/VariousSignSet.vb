''' <summary>
''' Unicode Khmer sign code points. U+17C9 and U+17CA have no names here.
''' </summary>
Public Class VariousSignSet
  ''' <summary>
  ''' Each field holds a Khmer code point as an Integer, the same type AscW returns for a Char, so
  ''' characters can be compared to these values directly.
  ''' </summary>
  Public Shared NIKAHIT As Integer = &H17C6
  Public Shared REAHMUK As Integer = &H17C7
  Public Shared YUUKALEAPINTU As Integer = &H17C8
  Public Shared BANTOC As Integer = &H17CB
  Public Shared ROBAT As Integer = &H17CC
  Public Shared TOANDAKHIAT As Integer = &H17CD
  Public Shared KAKABAT As Integer = &H17CE
  Public Shared AHSDA As Integer = &H17CF
  Public Shared SANNYA As Integer = &H17D0
  Public Shared VIRIAM As Integer = &H17D1
  ''' <summary>
  ''' In Unicode, COENG makes the consonant after it take its subscript form, joining consonant
  ''' clusters.
  ''' </summary>
  Public Shared COEUNG As Integer = &H17D2
  Public Shared BATHAMASAT As Integer = &H17D3
  ''' <summary>
  ''' KHAN is the Khmer full stop that ends a sentence.
  ''' </summary>
  Public Shared KHAN As Integer = &H17D4
  Public Shared BARIYOOSAN As Integer = &H17D5
  Public Shared CAMNU_PII_KUUK As Integer = &H17D6
  Public Shared LEK_TOO As Integer = &H17D7
  Public Shared BEYYAL As Integer = &H17D8
  Public Shared MUAN As Integer = &H17D9
  Public Shared KOOMUUT As Integer = &H17DA
End Class
