<%@ Page %>
<html><body><p>Ocurri&oacute; un error al atender la p&aacute;gina.</p></body></html>
