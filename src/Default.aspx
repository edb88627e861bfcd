<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="UI.AssignDep.Web._Default" %>
<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Frameset//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-frameset.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head><title>可核銷單位設定</title></head>
<frameset id="MyFrame" name="MyFrame" rows="0,*">
    <frame name="topFrame" src="<%= strTopUrl %>" />
    <frame name="btmFrame" src="<%: strBtmUrl %>" />
</frameset>
</html>
