' Generates client-side JavaScript for Telerik RadWindow pop-ups as strings and registers them on
' the current page through HelpersObnorelPublic.Scripts. It also builds image tags whose click
' opens a window. The scripts depend on each other by name: the resize functions call
' GetRadWindow, which only SetRadWindowScripts defines, so both blocks must be on the page. The
' onclick text from OpenWindowImageTag calls radWin_Open, which SetOpenWindowScript registers. The
' resize and open scripts also use jQuery's $.
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports HelpersObnorelPublic

Public Class RadWindow
  Public Shared Sub SetRadWindowScripts()
    Dim theScript As New StringBuilder
    ' Each fragment starts with a carriage return so every emitted statement sits on its own line
    ' of the registered block.
    theScript.Append(vbCr & "function GetRadWindow(){")
    theScript.Append(vbCr & "  var oWindow = null;")
    ' Looks first for a radWindow reference on the page's own window, then on the frame element
    ' hosting the page; null comes back only when neither has one.
    theScript.Append(vbCr & "  if (window.radWindow) oWindow = window.radWindow;")
    theScript.Append(vbCr & "  else if (window.frameElement.radWindow) oWindow = window.frameElement.radWindow;")
    theScript.Append(vbCr & "  return oWindow;")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function radWin_Close(args){")
    theScript.Append(vbCr & "  GetRadWindow().close(args);")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function radWin_CloseAndRedirect(url){")
    theScript.Append(vbCr & "  var rWin = GetRadWindow();")
    theScript.Append(vbCr & "  rWin.close();")
    ' The window is closed first; the opener is then redirected only for a non-empty url, so a
    ' missing or empty url just closes.
    theScript.Append(vbCr & "  if (url && url != '') rWin.BrowserWindow.location.href = url;")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function radWin_RefreshParentPage(){")
    ' Assigning the opener's href to itself reloads the opener at its current address.
    theScript.Append(vbCr & "  GetRadWindow().BrowserWindow.location.href = GetRadWindow().BrowserWindow.location.href;")
    theScript.Append(vbCr & "}")
    ' With the same name declared twice, this later declaration is the one the browser keeps, so
    ' null or empty params also reload the opener unchanged.
    theScript.Append(vbCr & "function radWin_RefreshParentPage(params){")
    theScript.Append(vbCr & "  var openerLocation = GetRadWindow().BrowserWindow.location;")
    theScript.Append(vbCr & "  if (params==null || params.length==0) {")
    theScript.Append(vbCr & "      GetRadWindow().BrowserWindow.location.href = openerLocation.href;")
    theScript.Append(vbCr & "      return;")
    theScript.Append(vbCr & "  }")
    ' When the opener has no query string, params are appended with one '?', e.g. opener "/a.aspx"
    ' with "x=1" or "?x=1" both give "/a.aspx?x=1".
    theScript.Append(vbCr & "  if (openerLocation.href.indexOf('?')<0) {")
    theScript.Append(vbCr & "      var queryDelimiter = (params.substring(0,1)=='?') ? '' : '?';")
    theScript.Append(vbCr & "      GetRadWindow().BrowserWindow.location.href = openerLocation.href + queryDelimiter + params;")
    theScript.Append(vbCr & "      return;")
    theScript.Append(vbCr & "  }")
    ' The path before '?' is kept, and the existing pairs are taken from location.search without
    ' its leading '?'. A pair of params replaces the existing pair of its name, or is added.
    theScript.Append(vbCr & "  var href = openerLocation.href.substring(0, openerLocation.href.indexOf('?'));")
    theScript.Append(vbCr & "  var queryString = openerLocation.search.substring(1, openerLocation.search.length);")
    theScript.Append(vbCr & "  var newQueryString = '?';")
    theScript.Append(vbCr & "  var splQueryString = queryString.split('&');")
    theScript.Append(vbCr & "  var splParams = params.replace(/^\?/, '').split('&');")
    ' For opener "/a.aspx?x=1&y=2" and params "y=5&z=3", y is replaced and z appended, giving
    ' "/a.aspx?x=1&y=5&z=3".
    theScript.Append(vbCr & "  for (var i=0; i<splParams.length; i++) {")
    theScript.Append(vbCr & "      var splParamsParam = splParams[i].split('=');")
    theScript.Append(vbCr & "      for (var j=0; j<splQueryString.length; j++) {")
    theScript.Append(vbCr & "          var splQueryStringParam = splQueryString[j].split('=');")
    theScript.Append(vbCr & "          if (splQueryStringParam[0] == splParamsParam[0]) {")
    theScript.Append(vbCr & "              splQueryString[j] = splParams[i];")
    theScript.Append(vbCr & "              break;")
    theScript.Append(vbCr & "          }")
    theScript.Append(vbCr & "      }")
    ' j reaches the array length only when the inner loop ran out without a break, i.e. no
    ' existing pair had this name, so the pair is pushed. This works because var makes j visible
    ' after the loop.
    theScript.Append(vbCr & "      if (j == splQueryString.length) splQueryString.push(splParams[i]);")
    theScript.Append(vbCr & "  }")
    theScript.Append(vbCr & "  GetRadWindow().BrowserWindow.location.href = href + newQueryString + splQueryString.join('&');")
    theScript.Append(vbCr & "}")
    HelpersObnorelPublic.Scripts.RegisterBlockHeader(theScript.ToString, "js_lanbevia_radWindow")
  End Sub

  ''' <summary>
  ''' Registers a script that, on window load, resizes the first window of the RadWindow manager to
  ''' the parent document's body height plus 239 pixels. Assigning window.onload replaces any
  ''' handler set earlier the same way.
  ''' </summary>
  Public Shared Sub SetResizeParentWindow()
    Dim theScript As New StringBuilder
    theScript.Append(vbCr & "function resizeFrame(){")
    theScript.Append(vbCr & "  var newHeight = window.parent.document.body.offsetHeight + 239;")
    theScript.Append(vbCr & "  GetParentRadWindow().set_height(newHeight);")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function GetParentRadWindow(){")
    theScript.Append(vbCr & "  var oWindow = null;")
    theScript.Append(vbCr & "  if (window.radWindow) oWindow = window.radWindow;")
    theScript.Append(vbCr & "  else if (window.frameElement.radWindow) oWindow = window.frameElement.radWindow;")
    theScript.Append(vbCr & "  var radWM = oWindow.get_windowManager();")
    ' The window returned is the manager's first window, not necessarily the one hosting this
    ' page.
    theScript.Append(vbCr & "  var parentWidow = radWM.get_windows()[0];")
    theScript.Append(vbCr & "  return parentWidow;")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "window.onload = function(){")
    theScript.Append(vbCr & " resizeFrame();")
    theScript.Append(vbCr & "}")
    HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(theScript.ToString, "")
  End Sub

  ''' <summary>
  ''' Registers radWin_ResizeFrame and radWin_ResizeFrameTo, which fit the hosting RadWindow to this
  ''' page's body size, and runs the fit once when the DOM is ready.
  ''' </summary>
  Public Shared Sub SetResizeFrameScript()
    Dim theScript As New StringBuilder
    theScript.Append(vbCr & "function radWin_ResizeFrame(){")
    theScript.Append(vbCr & "  resizeFrame();")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function radWin_ResizeFrameTo(h, w){")
    theScript.Append(vbCr & "  resizeFrameTo(h, w);")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function resizeFrame(){")
    theScript.Append(vbCr & "  var rWin = GetRadWindow();")
    theScript.Append(vbCr & "  var parentHeight = top.$(document).height();")
    ' Only the body height plus 42 pixels is applied; the width is left unchanged. If no hosting
    ' window is found, nothing is resized.
    theScript.Append(vbCr & "  var bodyHeight = $('body').height() + 42;")
    theScript.Append(vbCr & "  if (rWin) rWin.set_height(bodyHeight);")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & "function resizeFrameTo(h, w){")
    theScript.Append(vbCr & "  var height = $('body').height() + 39;")
    theScript.Append(vbCr & "  var width = $('body').width() + 20;")
    ' Given sizes act as minimums over the measured body plus margins, e.g. body 500×300 with
    ' h=600 and no w gives height max(539,600)=600 and width 320.
    theScript.Append(vbCr & "  if (h) height = Math.max(height, h);")
    theScript.Append(vbCr & "  if (w) width = Math.max(width, w);")
    theScript.Append(vbCr & "  var rWin = GetRadWindow();")
    theScript.Append(vbCr & "  if (rWin){")
    theScript.Append(vbCr & "      rWin.set_width(width);")
    theScript.Append(vbCr & "      rWin.set_height(height);")
    theScript.Append(vbCr & "  }")
    theScript.Append(vbCr & "}")
    theScript.Append(vbCr & " $(function() {")
    theScript.Append(vbCr & "      radWin_ResizeFrame();")
    theScript.Append(vbCr & "  });")
    HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(theScript.ToString, "")
  End Sub

  ''' <summary>
  ''' Registers radWin_Open, which reuses the manager's first existing window rather than creating
  ''' one, and helpers for reaching the hosting and parent windows.
  ''' </summary>
  Public Shared Sub SetOpenWindowScript()
    Dim theScript As New StringBuilder
    Dim eol = Environment.NewLine
    theScript.Append(eol & "function radWin_Open(url, title, width, height, verticalAnchorObj){")
    theScript.Append(eol & "  var rWinS = GetRadWindowManager().GetWindows();")
    ' If the manager has no windows, radWin_Open does nothing.
    theScript.Append(eol & "  if (rWinS && rWinS.length && rWinS.length>0) {")
    theScript.Append(eol & "    var rWin = rWinS[0];")
    ' A missing or zero width falls back to the document width minus 60. A non-positive height
    ' leaves the window's height as it was.
    theScript.Append(eol & "    if (!width) width = $(document).width()-60;")
    theScript.Append(eol & "    if (width && width>0) rWin.set_width(width);")
    theScript.Append(eol & "    if (height && height>0) rWin.set_height(height);")
    theScript.Append(eol & "    rWin.setUrl(url);")
    theScript.Append(eol & "    rWin.set_title(title);")
    theScript.Append(eol & "    rWin.show();")
    theScript.Append(eol & "    rWin.center();")
    ' After centering, the window keeps its x position and is moved so its top sits 20 pixels
    ' below the anchor element's top.
    theScript.Append(eol & "    if (verticalAnchorObj) rWin.moveTo(rWin.getWindowBounds().x, verticalAnchorObj.offset().top + 20);")
    theScript.Append(eol & "  }")
    theScript.Append(eol & "}")
    theScript.Append(eol & "function radWin_GetRadWindow(){")
    theScript.Append(eol & "  if (window.radWindow) return window.radWindow;")
    theScript.Append(eol & "  else if (window.frameElement.radWindow) return window.frameElement.radWindow;")
    theScript.Append(eol & "}")
    theScript.Append(eol & "function radWin_GetParentRadWindow(){")
    theScript.Append(eol & "  var browserWindow = radWin_GetRadWindow().BrowserWindow;")
    theScript.Append(eol & "  if (browserWindow.radWindow) return browserWindow.radWindow;")
    theScript.Append(eol & "  else if (browserWindow.frameElement.radWindow) return browserWindow.frameElement.radWindow;")
    theScript.Append(eol & "}")
    theScript.Append(eol & "function radWin_ReziseParent(height){")
    theScript.Append(eol & "  var thisWindow = radWin_GetRadWindow();")
    theScript.Append(eol & "  var parentWindow = radWin_GetParentRadWindow();")
    ' The parent is only grown, never shrunk, e.g. height 400 gives minimum 460; a 300-high parent
    ' becomes 460 and a 500-high one stays. This window is recentred either way.
    theScript.Append(eol & "  var minHeight = height + 60;")
    theScript.Append(eol & "  if (parentWindow.get_height() < minHeight) {")
    theScript.Append(eol & "    parentWindow.set_height(minHeight);")
    theScript.Append(eol & "  }")
    theScript.Append(eol & "  thisWindow.center();")
    theScript.Append(eol & "}")
    HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(theScript.ToString, "")
  End Sub

  Public Shared Overloads Function OpenWindowImageTag(imageURL As String,
                                      toolTip As String,
                                      editFormUrl As String,
                                      theGUID As String,
                                      windowTitle As String,
                                      openerGrid As Telerik.Web.UI.RadGrid,
                                      width As Integer,
                                      height As Integer,
                                      anchorObj_clientID As String,
                                      hid_AjaxRequestArgs As HiddenField) As String
    ' editFormUrl is a composite format string, e.g. "Edit.aspx?id={0}" with theGUID "abc" gives
    ' "Edit.aspx?id=abc".
    Dim formatedUrl As String = String.Format(editFormUrl, theGUID)
    Return OpenWindowImageTag(imageURL, toolTip, formatedUrl, windowTitle,
                              openerGrid, width, height, anchorObj_clientID,
                              hid_AjaxRequestArgs)
  End Function
  Public Shared Overloads Function OpenWindowImageTag(imageURL As String,
                                      toolTip As String,
                                      editFormUrl As String,
                                      urlArgs As String(),
                                      windowTitle As String,
                                      openerGrid As Telerik.Web.UI.RadGrid,
                                      width As Integer,
                                      height As Integer,
                                      anchorObj_clientID As String,
                                      hid_AjaxRequestArgs As HiddenField) As String
    ' The array elements fill {0}, {1} and so on in order. A placeholder beyond the array's length
    ' makes String.Format throw a FormatException.
    Dim formatedUrl As String = String.Format(editFormUrl, urlArgs)
    Return OpenWindowImageTag(imageURL, toolTip, formatedUrl, windowTitle,
                              openerGrid, width, height, anchorObj_clientID,
                              hid_AjaxRequestArgs)
  End Function
  ''' <summary>
  ''' Turns the integer sizes into strings for OpenWindow. A 0 width therefore reaches radWin_Open
  ''' as 0 and falls back to the document width minus 60, while a 0 height leaves the height
  ''' unchanged.
  ''' </summary>
  Private Shared Overloads Function OpenWindowImageTag(imageURL As String,
                                             toolTip As String,
                                             formatedUrl As String,
                                             windowTitle As String,
                                             openerGrid As Telerik.Web.UI.RadGrid,
                                             width As Integer,
                                             height As Integer,
                                             anchorObj_clientID As String,
                                             hid_AjaxRequestArgs As HiddenField) As String
    Dim imageOnClick As String = CStr(Scripts.RadWindow.OpenWindow(formatedUrl,
                                                              windowTitle,
                                                              CStr(width),
                                                              CStr(height),
                                                              hid_AjaxRequestArgs,
                                                              openerGrid,
                                                              anchorObj_clientID))
    ' The onclick text ends in "return false;", so clicking the image opens the window without the
    ' browser following any default action.
    Return HTML.ImageTag(imageURL, toolTip, imageOnClick, "")
  End Function

End Class
