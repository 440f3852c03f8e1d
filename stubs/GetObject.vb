' Stand-in for AutoCAD Civil 3D 2011's COM: compiled into 002_COMInteropVBdotNet, in its root
' namespace, so that the unqualified GetObject of its Commands.vb reaches this first. There is no
' COM here; Microsoft.VisualBasic's GetObject creates the class whose ProgId fits when the path is
' "", but throws at once for Nothing (vbNullString), so Nothing is handed on as "".
Module ComGetObject
    Function GetObject(PathName As String, [Class] As String) As Object
        Return Interaction.GetObject(If(PathName, ""), [Class])
    End Function
End Module
