-- The antenatal summary page's tables, in their plainest form: every column that the page reads.
-- Dates that the page shows as they are stored (and_phyexamdate, us_date, and_pelvicasesdate,
-- ac_date, ord_date) are dd/MM/yyyy text.

create table doctors (
    do_code text primary key, salutalias text, doc_name text
);

create table doctor_settings (
    do_code text primary key, default_doc_label text
);

create table blood_groups (
    bgc_code text primary key, bgc_alias text
);

-- One row a visit: its key, patient, doctor, serial number and date, and its antenatal notes.
create table antenatal_notes (
    opn_key serial primary key, pt_no text not null, do_code text, ip_no integer not null, ant_date date not null,
    anc_aanemia text, anc_allergies text, anc_doppler text, anc_dtother text,
    anc_dtothersrem text, anc_ectopic text, anc_husname text, anc_ict text,
    anc_maritalhist text, anc_maturity text, anc_medicalhist text, anc_others text,
    anc_pastsurgical text, anc_ratio text, anc_review text, anc_rskjvd text,
    anc_rskjvdrem text, anc_torchinfec text, anc_usg1 text, anc_usg2 text,
    anc_usg3 text, anc_usg4 text, anc_usg5 text, anc_uti text,
    and_pelvicasesdate text, and_phyexamdate text, ann_marital text, ann_menarch text,
    bg_code text, bowels text, da_antenotes text, da_assess text,
    da_genetic text, dt_alcohol text, dt_alcoholrem text, dt_breastcare text,
    dt_breastcarerem text, dt_breastfeed text, dt_breastfeedrem text, dt_circum text, dt_circumrem text,
    dt_coitus text, dt_coitusrem text, dt_deliverytype text, dt_deliverytyperem text,
    dt_dental text, dt_dentalrem text, dt_diet text, dt_dietrem text,
    dt_drug text, dt_drugrem text, dt_earlydischarge text, dt_earlydischargerem text,
    dt_exercise text, dt_exerciserem text, dt_fmcounts text, dt_fmcountsrem text,
    dt_laboursupp text, dt_laboursupprem text, dt_nutrition text, dt_nutritionrem text,
    dt_painrelief text, dt_painreliefrem text, dt_pregnancy text, dt_pregnancyrem text,
    dt_premature text, dt_prematurerem text, dt_prenatal text, dt_prenatalrem text,
    dt_rest text, dt_restrem text, dt_room text, dt_roomrem text,
    dt_smoke text, dt_smokerem text, dt_travel text, dt_travelrem text,
    dt_workplan text, dt_workplanrem text, dymeno text, edd date,
    edd_revised date, flow text, gravida numeric, heavy_birth_weight numeric,
    imb text, lmp date, lmp_cycle text, low_birth_weight numeric,
    menstrual text, micturition text, para numeric, pcb text,
    pe_abdomen text, pe_abdomen_rem text, pe_adnexa text, pe_adnexa_rem text,
    pe_breast text, pe_breast_rem text, pe_cervix text, pe_cervix_rem text,
    pe_cytology text, pe_cytology_rem text, pe_ent text, pe_ent_rem text,
    pe_fornices text, pe_fornices_rem text, pe_head text, pe_head_rem text,
    pe_heart text, pe_heart_rem text, pe_neuro text, pe_neuro_rem text,
    pe_pelvis text, pe_pelvis_rem text, pe_resp text, pe_resp_rem text,
    pe_teeth text, pe_teeth_rem text, pe_uterus text, pe_uterus_rem text,
    pe_vagina text, pe_vagina_rem text, pmb text, tot_abortion numeric,
    tot_ectopic numeric, tot_live_birth numeric, tot_neonatal_death numeric, tot_pregnancy numeric,
    tot_stillbirth numeric, us date, us_ac text, us_afi text,
    us_ageduration text, us_amnofluid text, us_bpd text, us_comments text,
    us_crl text, us_date text, us_efw text, us_fh text,
    us_fl text, us_gender text, us_gestage text, us_gestagedays text,
    us_gs text, us_hc text, us_nt text, us_pl text,
    us_plasanta text, us_presentation text, us_ys text
);

create table antenatal_course (
    opn_key integer not null references antenatal_notes on delete cascade,
    ac_slno integer, acc_liquorstate text, ac_bp text, ac_comm text, ac_date text,
    ac_fh text, ac_fundalht text, ac_gestage text, ac_gestageu text,
    ac_hb text, ac_hrisk text, ac_odemaft text, ac_presentn text,
    ac_sign text, ac_urinesug text, ac_weight numeric not null default 0, and_retvisit text,
    acc_ut text, acc_complaints text
);

create table obstetric_remarks (
    opn_key integer not null references antenatal_notes on delete cascade, ord_date text,
    orc_haemoglobin text, orc_platelet text, orc_bt text, orc_ct text, orc_hbsag text, orc_vrdl text,
    orc_hiv text, orc_tsh text, orc_gtt text, orc_rbs text
);

create table prev_pregnancies (
    opn_key integer not null references antenatal_notes on delete cascade, pp_year integer, pp_gender text,
    pp_gestage text, pp_birthwt text, pp_deltype text, pp_birthplace text, pp_duration text,
    ppc_currstatus text, pp_comments text
);

create table op_consultations (
    opn_key serial primary key, ip_no integer, pt_no text, do_code text, other_diagnosis text
);
