''' <summary>
''' Holds shared references to the program's forms, reachable from any form.
''' </summary>
Module Module1
    Friend f1 As Form1
    Friend f2 As Form2
    Friend f3 As Form3
    Friend f4 As Form4
    Friend f5 As Form5
    Friend f7 As Form7
End Module
