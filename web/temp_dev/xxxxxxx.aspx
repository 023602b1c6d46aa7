<%@ Page Language="C#" AutoEventWireup="false" Inherits="temp_dev_xxxxxxx" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title></title>
    <script src="../js/jquery.js"></script>
    <script src="../js/jquery-migrate.js"></script>
    <script src="../js/jquery.tablednd.js"></script>
    <script src="../js/kendo.all.min.js"></script>
    <link href="../skins/kendo/kendo.common.min.css" rel="stylesheet" />
    <link href="../skins/kendo/kendo.silver.min.css" rel="stylesheet" />
    <script type="text/javascript">
        $(function() {
            // Initialise the first table (as before)
            $('#div_strips').kendoTabStrip({
                tabPosition: 'top',
                animation: {
                    effect: 'fadeIn'
                }
            });
            $(".tableDND").tableDnD({
                onDrop: function (table, row) { console.log(table); console.log(row); }
            });
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <div id="div_strips">
            <ul>
                <li>Alpha</li>
                <li>Beta</li>
            </ul>
            <div>
                <table id="table-1" class="tableDND" cellspacing="0" cellpadding="2" border="1" style="background:wheat;">
                    <tr id="1"><td>1.1</td><td>One</td><td>some text</td></tr>
                    <tr id="2"><td>1.2</td><td>Two</td><td>some text</td></tr>
                    <tr id="3"><td>1.3</td><td>Three</td><td>some text</td></tr>
                    <tr id="4"><td>1.4</td><td>Four</td><td>some text</td></tr>
                    <tr id="5"><td>1.5</td><td>Five</td><td>some text</td></tr>
                    <tr id="6"><td>1.6</td><td>Six</td><td>some text</td></tr>
                </table>
            </div>
            <div>
                <table id="table-2" class="tableDND" cellspacing="0" cellpadding="2" border="1" style="background:skyblue;">
                    <tr id="1"><td>2.1</td><td>One</td><td>some text</td></tr>
                    <tr id="2"><td>2.2</td><td>Two</td><td>some text</td></tr>
                    <tr id="3"><td>2.3</td><td>Three</td><td>some text</td></tr>
                    <tr id="4"><td>2.4</td><td>Four</td><td>some text</td></tr>
                    <tr id="5"><td>2.5</td><td>Five</td><td>some text</td></tr>
                    <tr id="6"><td>2.6</td><td>Six</td><td>some text</td></tr>
                </table>
            </div>
        </div>
    </form>
</body>
</html>
