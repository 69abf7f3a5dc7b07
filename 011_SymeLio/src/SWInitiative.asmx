<%@ WebService Class="SymeLio.SWInitiative" %>
