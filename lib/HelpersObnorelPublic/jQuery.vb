Namespace HelpersObnorelPublic

    ''' <summary>jQuery script of the pages.</summary>
    Public Class jQuery

        ''' <summary>How the answer of an Ajax request is read: as text, or as JSON.</summary>
        Public Enum ajaxType
            GET_result = 0
            GET_json = 10
        End Enum

        ''' <summary>
        ''' The script of a jQuery GET request of the URL with the data (an object literal's
        ''' members); onSuccess runs with data (the answer), onError with xhr, then onComplete.
        ''' </summary>
        Public Shared Function jQueryAjax(ByVal url As String, ByVal type As ajaxType, ByVal data As String, ByVal onSuccess As String, ByVal onError As String, ByVal onComplete As String) As String
            Return String.Format("$.ajax({{type:'GET',url:'{0}',dataType:'{1}',cache:false,data:{{{2}}},success:function(data){{{3}}},error:function(xhr){{{4}}},complete:function(){{{5}}}}});",
                                 url, If(type = ajaxType.GET_json, "json", "text"), data, onSuccess, onError, onComplete)
        End Function

    End Class

End Namespace
