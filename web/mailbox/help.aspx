<%@ Page Language="C#" Inherits="BelriZo.help" %>
<form id="Form1" method="post" runat="server">
<p class="title">Help</p>
<p>Inbox and folders: read, move and delete your mail; the folder page shows the space each folder takes.</p>
<p>Compose: write to one or more addresses separated by ";", attach files, and send or keep the mail as a draft.</p>
<p>Search: find mail by subject, sender, sender name, date and size in the folders you tick.</p>
<p>Address book: keep your contacts, import and export them as a CSV file, and sort them into groups.</p>
<p>Settings: personal information, filters, signatures, options and the auto reply.</p>
</form>
