' Gathers Label0 to Label16 of the default Form1 instance into one array, so lbl(n) is LabelN.
Imports WindowsApplication2.Form1

Module Module1
    Public lbl() As Label = New Label() {Form1.Label0, Form1.Label1, Form1.Label2, Form1.Label3, Form1.Label4, Form1.Label5, Form1.Label6, Form1.Label7, Form1.Label8, Form1.Label9, Form1.Label10, Form1.Label11, Form1.Label12, Form1.Label13, Form1.Label14, Form1.Label15, Form1.Label16}
End Module
