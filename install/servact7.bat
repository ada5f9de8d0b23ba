rem The batch the vendor keeps in /varios of its update server, which every update fetches into ZACT7 for the
rem other computers of the site (FtpBraletro.vb Recibe_Braletro): a placeholder that does nothing.
