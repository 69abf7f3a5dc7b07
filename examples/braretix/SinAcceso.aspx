<%@ Page %>
<html><body><p>No tiene acceso a esta p&aacute;gina.</p></body></html>
