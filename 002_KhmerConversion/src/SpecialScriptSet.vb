''' <summary>
''' Holds the special-script codes, most of them at or above LOW_BOUND, which the engine routes away
''' from the normal consonant and vowel handling.
''' </summary>
Public Class SpecialScriptSet
  Public Shared LOW_BOUND As Integer = &H3000 '//12288
  Public Shared KHA_NYO_AM As Integer = &H3000
  Public Shared SRAK_I_TOANDAKHIAT As Integer = &H3001 '(create srak_i  +  toandakhiat)
  Public Shared GIVE As Integer = &H3002
  Public Shared BA_AU As Integer = &H3003
  Public Shared BA_AA As Integer = &H3004
  Public Shared SRAK_AM As Integer = &H3005
  Public Shared SRAK_AA_REAHMUK As Integer = &H3006
  Public Shared ILLEGAL_LYY As Integer = &H3007
  Public Shared ILLEGAL_NYO As Integer = &H3008
  Public Shared MO_MUSIKATOAN As Integer = &H3011
  Public Shared NGO_MUSIKATOAN As Integer = &H3012
  Public Shared NYO_MUSIKATOAN As Integer = &H3013
  Public Shared YO_MUSIKATOAN As Integer = &H3014
  Public Shared RO_MUSIKATOAN As Integer = &H3015
  Public Shared BA_MUSIKATOAN As Integer = &H3016
  Public Shared SRAK_OM As Integer = &H3017
  ''' <summary>
  ''' Shares its value with SRAK_AM, so a Select Case on the code cannot tell them apart.
  ''' </summary>
  Public Shared OY_ACLEDA As Integer = &H3005
  Public Shared BA_MUSIKATOAN_AU As Integer = &H3018
  Public Shared RO_KER As Integer = &H3019
  ''' <summary>
  ''' BO, and NYO_ANG below, share the value of SRAK_AA_REAHMUK; A and AO likewise share ILLEGAL_LYY
  ''' and ILLEGAL_NYO.
  ''' </summary>
  Public Shared BO As Integer = &H3006
  Public Shared A As Integer = &H3007
  Public Shared AO As Integer = &H3008
  Public Shared NYO_ANG As Integer = &H3006
  Public Shared srak_a As Integer = &H17B6
End Class
