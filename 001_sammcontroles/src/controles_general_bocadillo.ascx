<%@ Control Language="VB" Inherits="samm_controles.controles_general_bocadillo" %>
