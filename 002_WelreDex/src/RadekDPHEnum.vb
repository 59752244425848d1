''' <summary>
''' Six members with explicit consecutive values 20 through 25, which stay stable if members are
''' reordered.
''' </summary>
Public Enum RadekDPHEnum
    Dodani_zbozi_Do_jineho_clenskeho_statu = 20
    Poskytnuti_sluzeb_s_mistem_plneni_v_jinem_clenskem_state = 21
    Vyvoz_zbozi = 22
    Dodani_noveho_dopravniho_prostredku_osobe_neregistrovane_k_dani_v_jinem_clenskem_state_EU = 23
    Zasilani_zbozi_Do_jineho_clenskeho_statu = 24
    Rezim_preneseni_danove_povinnosti_92a_dan_odvede_zakaznik = 25
End Enum
