'''<summary>
''' 报表共用函数: 参数变量替换,预览标题的调试信息
'''</summary>
Public NotInheritable Class KHShared

    '调试开关:程序配置文件 system.diagnostics/switches 中 KhShowDebugString 为 1 时打开,缺省关闭
    Private Shared ReadOnly swShowDebugString As New BooleanSwitch("KhShowDebugString", "报表预览标题显示处理步骤")

    '''<summary>
    ''' 过程功能: 用参数表各行的值替换文本中的参数标记(如 {=d}),标记不区分大小写
    ''' 过程名称: KHReplaceVariable
    ''' 参数说明: strText       -- 报表标题,副标题,页头或页脚文本
    '''           tabParameters -- 参数表:ObjectCode 参数标记,ObjectName 参数名称,ObjectValue 参数值;可为Nothing
    ''' 返回类型: String  -- 替换后的文本;没有参数表或文本中没有标记时原样返回
    '''</summary>
    Public Shared Function KHReplaceVariable(ByVal strText As String, ByVal tabParameters As DataTable) As String
        If Len(strText) = 0 OrElse tabParameters Is Nothing Then Return strText
        For Each rowParameter As DataRow In tabParameters.Rows
            Dim strCode As String = rowParameter.Item("ObjectCode").ToString
            Dim strValue As String = rowParameter.Item("ObjectValue").ToString
            If Len(strCode) > 0 Then
                strText = Regex.Replace(strText, Regex.Escape(strCode), Function(m As Match) strValue, RegexOptions.IgnoreCase)
            End If
        Next
        Return strText
    End Function

    '''<summary>
    ''' 过程功能: 返回预览窗口的标题,调试开关打开时返回带处理步骤的详细标题
    ''' 过程名称: KhShowDebugString
    ''' 参数说明: strNormal -- 一般标题
    '''           strDebug  -- 调试时的详细标题
    ''' 返回类型: String
    '''</summary>
    Public Shared Function KhShowDebugString(ByVal strNormal As String, ByVal strDebug As String) As String
        If swShowDebugString.Enabled Then Return strDebug
        Return strNormal
    End Function

End Class
