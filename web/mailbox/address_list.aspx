<%@ Page Language="C#" Inherits="BelriZo.address_list" %>
<form name="from1" id="from1" action="address_list.aspx">
<input type="hidden" name="fromwindow" value="" />
<script type="text/javascript">
function selectIt(name, email) {
  var w = document.from1.fromwindow.value == 'open' ? opener : parent;
  var f = w.document.forms['msg'].elements['headerto'];
  var a = name != email ? '"' + name + '" <' + email + '>' : email;
  f.value = f.value.replace(/[;\s]*$/, '') == '' ? a : f.value.replace(/[;\s]*$/, '') + ';' + a;
}
</script>
<table width="100%"><tr>
<%= _Line1 %>
</tr><tr>
<%= _Line2 %>
</tr></table>
</form>
