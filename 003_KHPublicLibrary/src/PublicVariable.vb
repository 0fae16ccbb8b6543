'''<summary>
''' 公用变量:软件用户号(主程序启动时按 PublicSystem.KhSoftUserNumber 设置)和软件序列号(序列号登记窗体读写)
'''</summary>
Public Module PublicVariable
    Public strSoftUserNumber As String       '软件用户号
    Public strSoftSerialNumber As String     '软件序列号
End Module
