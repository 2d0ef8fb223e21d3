-- The records' tables, created by ./site start where they are missing.
CREATE TABLE IF NOT EXISTS hospital (
    mh_code varchar(10) PRIMARY KEY,
    mhc_desc varchar(200) NOT NULL,
    mhc_address varchar(400),
    mhc_phone varchar(50)
);

CREATE TABLE IF NOT EXISTS hospital_settings (
    webimagepath varchar(400),
    defaultunitoftemp char(1)
);

CREATE TABLE IF NOT EXISTS department (
    dep_code varchar(10) PRIMARY KEY,
    dep_name varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS doctor (
    do_code varchar(10) PRIMARY KEY,
    doc_name varchar(100) NOT NULL,
    doc_qual varchar(100),
    dep_code varchar(10) REFERENCES department
);

CREATE TABLE IF NOT EXISTS users (
    us_code varchar(10) PRIMARY KEY,
    us_name varchar(100) NOT NULL,
    usershortname varchar(30)
);

CREATE TABLE IF NOT EXISTS patient_type (
    ptcode varchar(10) PRIMARY KEY,
    ptc_desc varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS patient (
    pt_no bigserial PRIMARY KEY,
    ptc_ptname varchar(100) NOT NULL,
    ptc_sex char(1) NOT NULL,
    ptd_dob timestamp,
    ptn_yearage integer NOT NULL DEFAULT 0,
    ptn_monthage integer NOT NULL DEFAULT 0,
    ptn_dayage integer NOT NULL DEFAULT 0,
    ptc_nationality varchar(50),
    religion varchar(50),
    region varchar(50),
    occupation varchar(50),
    ptdesignation varchar(50),
    marritalstatus varchar(20),
    nextofkin varchar(100),
    kinrelation varchar(50),
    ptc_kincontactno varchar(30),
    ptc_lophone varchar(30),
    ptc_mobile varchar(30),
    ptc_email varchar(100),
    ptc_bloodgroup varchar(10),
    prphone varchar(30),
    refdoctor varchar(100),
    reffrom varchar(100),
    ptc_loadd1 varchar(100),
    ptc_loadd2 varchar(100),
    ptc_loadd3 varchar(100),
    ptc_loadd4 varchar(100),
    ptc_lopin varchar(20),
    ptc_pradd1 varchar(100),
    ptc_pradd2 varchar(100),
    ptc_pradd3 varchar(100),
    ptc_pradd4 varchar(100),
    ptc_pradd5 varchar(100),
    prpin varchar(20),
    ptd_date timestamp,
    ptcode varchar(10) REFERENCES patient_type,
    ptc_type char(1),
    ptc_insurance char(1),
    employeeid varchar(30),
    us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS visit (
    opn_key bigserial PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    vsd_date timestamp NOT NULL,
    do_code varchar(10) NOT NULL REFERENCES doctor,
    dep_code varchar(10) NOT NULL REFERENCES department
);

CREATE TABLE IF NOT EXISTS admission (
    ip_no varchar(20) PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    admitdate timestamp NOT NULL,
    dischargedate timestamp,
    do_code varchar(10) NOT NULL REFERENCES doctor,
    dep_code varchar(10) NOT NULL REFERENCES department,
    bdc_no varchar(20),
    iprefdoctor varchar(100),
    roomtype varchar(50),
    specialty varchar(100),
    disstatus varchar(50)
);

CREATE TABLE IF NOT EXISTS vitals (
    vt_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    vtd_date timestamp NOT NULL,
    sbp integer,
    dbp integer,
    pulse integer,
    temperature numeric(4,1),
    respiration integer,
    weight numeric(5,1),
    spo2 integer,
    pco2 numeric(5,1),
    cvp numeric(5,1),
    etco2 numeric(5,1),
    hco3 numeric(5,1),
    ph numeric(4,2),
    fhs integer,
    vtn_hc numeric(5,1),
    vtn_apgar integer,
    vtn_abdomgirth numeric(5,1),
    bowelwash varchar(50)
);

CREATE TABLE IF NOT EXISTS medicine (
    itemcode varchar(20) PRIMARY KEY,
    genericname varchar(100) NOT NULL,
    medicinename varchar(100) NOT NULL,
    strength varchar(50)
);

INSERT INTO hospital (mh_code, mhc_desc, mhc_address, mhc_phone) VALUES ('01', 'General Hospital', 'Main Road', '0000 000000') ON CONFLICT DO NOTHING;
INSERT INTO hospital_settings (webimagepath, defaultunitoftemp) SELECT 'http://127.0.0.1:8080/OTImages', 'C' WHERE NOT EXISTS (SELECT 1 FROM hospital_settings);

-- ICD codes: the diagnoses and causes of death below refer to them.
CREATE TABLE IF NOT EXISTS icd (
    icd_code varchar(10) PRIMARY KEY,
    icc_desc varchar(200) NOT NULL,
    icc_orgicdcode varchar(10)
);

-- The diagnoses of an admission: icd_type 1 provisional, otherwise final.
CREATE TABLE IF NOT EXISTS ip_diagnosis (
    ipd_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    icd_code varchar(10) NOT NULL REFERENCES icd,
    icd_type integer NOT NULL
);

CREATE TABLE IF NOT EXISTS cause_of_death (
    pt_no bigint NOT NULL REFERENCES patient,
    ic_code varchar(10) NOT NULL REFERENCES icd,
    PRIMARY KEY (pt_no, ic_code)
);

CREATE TABLE IF NOT EXISTS nursing_note (
    nn_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    nursingnote_date timestamp NOT NULL,
    planof_action varchar(400),
    nursing_note text,
    us_code varchar(10) REFERENCES users
);

-- The history, examination and treatment plan written at admission, one per admission.
CREATE TABLE IF NOT EXISTS admission_history (
    ip_no varchar(20) PRIMARY KEY REFERENCES admission,
    complaints text,
    history text,
    ahn_respiration integer,
    ahn_pulse integer,
    ahn_sbp integer,
    ahn_dbp integer,
    ahn_temprature numeric(4,1),
    ahn_weight numeric(5,1),
    generalexam text,
    diagnosis text,
    ahc_isolation varchar(200),
    ahc_vitalsign varchar(200),
    ahc_diet varchar(200),
    ahc_activity varchar(200),
    ahc_plan text,
    ahn_cost integer,
    do_code varchar(10) REFERENCES doctor,
    ahd_entrydate timestamp
);

-- The sections of the admission history page by name, with their numbers.
CREATE TABLE IF NOT EXISTS admission_setting (
    asc_desc varchar(30) PRIMARY KEY,
    asn_ednslno integer NOT NULL
);

INSERT INTO admission_setting (asc_desc, asn_ednslno) VALUES ('Complaints', 1), ('History', 2), ('Assessment', 3), ('Isolation', 4), ('Vitals', 5), ('Diet', 6), ('Activity', 7), ('Plan', 8), ('GenExam', 9) ON CONFLICT DO NOTHING;

CREATE TABLE IF NOT EXISTS infusion_transfusion (
    it_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    itemlist varchar(200) NOT NULL,
    do_code varchar(10) REFERENCES doctor,
    starttime timestamp NOT NULL,
    endtime timestamp,
    us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS ip_consultation (
    opn_key bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    vsd_date timestamp NOT NULL,
    do_code varchar(10) NOT NULL REFERENCES doctor,
    othrinvestigation varchar(1000),
    advice varchar(1000)
);

CREATE TABLE IF NOT EXISTS investigation (
    inv_slno bigserial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES ip_consultation,
    procname varchar(50) NOT NULL,
    description varchar(200) NOT NULL,
    remarks varchar(500),
    reqdate timestamp NOT NULL
);

CREATE TABLE IF NOT EXISTS medicine_request (
    mr_slno bigserial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES ip_consultation,
    itemcode varchar(20) NOT NULL REFERENCES medicine,
    reqdate timestamp NOT NULL,
    dosage varchar(20),
    multiplefreq boolean NOT NULL DEFAULT false,
    frequency varchar(50),
    route varchar(50),
    period integer,
    periodtype char(1),
    remarks varchar(500),
    total_qty integer,
    adv_status integer NOT NULL
);

CREATE TABLE IF NOT EXISTS multi_dosage (
    md_slno bigserial PRIMARY KEY,
    mr_slno bigint NOT NULL REFERENCES medicine_request,
    mutidosagedesc varchar(50),
    period integer,
    periodtype char(1),
    dose numeric NOT NULL
);

CREATE TABLE IF NOT EXISTS initial_assessment (
    ia_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    nac_type varchar(20) NOT NULL,
    admissiondiagonisedesc varchar(1000),
    prehistorydesc varchar(1000),
    dischargediagonisedesc varchar(1000),
    nac_ambstatus varchar(100),
    nac_appearance varchar(100),
    nac_allergy varchar(200),
    nac_infect varchar(100),
    nac_isolation varchar(100),
    nac_restraint varchar(100),
    nac_orddocode varchar(10) REFERENCES doctor,
    nac_consentof varchar(100),
    nac_vulner varchar(200),
    nan_bradenscore integer,
    nan_painscore integer,
    nac_orientedto varchar(200),
    nan_comascore integer,
    nac_nutritype varchar(100),
    nac_nutricat varchar(100),
    nac_nutricatrem varchar(200),
    nac_feed varchar(100),
    nac_hygiene varchar(100),
    nac_elimination varchar(100),
    nac_rehabpattern varchar(100),
    nac_vitals varchar(100),
    nac_fluidbal varchar(100),
    nac_recreation varchar(200),
    nac_habits varchar(200),
    nac_presenceof varchar(200),
    nac_valuables varchar(500),
    nac_educate varchar(500),
    nac_educaterem varchar(500),
    nac_referal varchar(500),
    nac_refdet varchar(500),
    us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS operation_note (
    otnote_code bigserial PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    do_code varchar(10) REFERENCES doctor,
    onc_mhcode varchar(10) REFERENCES hospital,
    ot_date timestamp NOT NULL,
    otstarttime timestamp,
    otendtime timestamp,
    tourniquetdurn integer,
    starttouniquet timestamp,
    endtourniquet timestamp,
    preoper text,
    postoper text,
    onc_postopinstructions text,
    ot_desc varchar(100),
    pos_desc varchar(100),
    intra_desc varchar(200),
    approachincision text,
    bloodtrunits integer,
    bg_alias varchar(10),
    estbloodloss numeric(7,2),
    sentobiopsyyesno char(1),
    frozensectionyesno char(1),
    cultureyesno char(1),
    speci_desc text,
    oprprocedure text,
    coursesurg text,
    oper_findings text,
    guttersdn text,
    acldn text,
    lateralmenidn text,
    loosedn text,
    desc_proc text,
    fatpaddn char(1),
    klebishdn char(1),
    patellardn char(1),
    lateralreldn char(1),
    dres_desc varchar(200),
    draintype_desc varchar(100),
    drain_no integer,
    suturedtoskinyesno char(1),
    spongecheckyesno char(1),
    onn_spongecount integer,
    onc_spongewhome varchar(100),
    recover_desc varchar(200),
    admbed char(1),
    rtc_desc varchar(100),
    remarks text,
    otheradv text
);

-- surgasst: 2 surgeon, 3 assistant
CREATE TABLE IF NOT EXISTS operation_surgeon (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    do_code varchar(10) NOT NULL REFERENCES doctor,
    surgasst integer NOT NULL
);

-- nursetype: S scrub, C circulating
CREATE TABLE IF NOT EXISTS operation_nurse (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    us_code varchar(10) NOT NULL REFERENCES users,
    nursetype char(1) NOT NULL
);

CREATE TABLE IF NOT EXISTS operation_anaesthesiologist (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    do_code varchar(10) NOT NULL REFERENCES doctor
);

CREATE TABLE IF NOT EXISTS operation_anaesthesia (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    as_desc varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS operation_wound_closure (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    wo_desc varchar(100),
    sm_desc varchar(100)
);

CREATE TABLE IF NOT EXISTS operation_implant (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    implant_desc varchar(200),
    sizes varchar(50),
    totalno integer
);

CREATE TABLE IF NOT EXISTS operation_postop_order (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    itemcode varchar(20) NOT NULL REFERENCES medicine,
    vsn_qty numeric(7,2),
    unc_alias varchar(20),
    dsc_desc varchar(50),
    mr_desc varchar(50),
    remarks text,
    vsn_days integer,
    periodtypedesc varchar(20),
    vsn_number numeric(7,2)
);

-- The image file is <hospital_settings.webimagepath>/<pt_no>/<phy_desc>/<filename>
CREATE TABLE IF NOT EXISTS operation_image (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    phy_desc varchar(100) NOT NULL,
    filename varchar(200) NOT NULL
);

CREATE TABLE IF NOT EXISTS operation_procedure (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    procedurename varchar(200) NOT NULL
);

CREATE TABLE IF NOT EXISTS operation_type (
    slno bigserial PRIMARY KEY,
    otnote_code bigint NOT NULL REFERENCES operation_note,
    operationtype varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS pain_assessment (
    pan_slno serial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    pan_cnt integer NOT NULL,
    pad_takendate timestamp NOT NULL,
    pan_painscore integer,
    pad_takentimeintervention timestamp,
    pan_painscoreintervention integer,
    pac_complication varchar(200),
    us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS pain_medicine (
    pan_slno integer NOT NULL REFERENCES pain_assessment,
    itemcode varchar(20) NOT NULL REFERENCES medicine
);

CREATE TABLE IF NOT EXISTS blood_sugar (
    bsc_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    bsc_date timestamp NOT NULL,
    time_type varchar(50),
    blood_sugar numeric,
    urine_keto varchar(20),
    insu_type varchar(50),
    insu_dose numeric,
    us_code varchar(10) REFERENCES users,
    verified_us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS braden_score (
    br_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    br_date timestamp NOT NULL,
    br_shift char(1) NOT NULL,
    brn_desc varchar(200) NOT NULL,
    brn_score integer
);

CREATE TABLE IF NOT EXISTS braden_intervention (
    nur_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    br_date timestamp NOT NULL,
    br_shift char(1) NOT NULL,
    nur_desc varchar(200) NOT NULL,
    nur_score char(1)
);

CREATE TABLE IF NOT EXISTS braden_turning (
    turn_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    br_date timestamp NOT NULL,
    br_shift char(1) NOT NULL,
    turndesc varchar(200) NOT NULL,
    turn_2h varchar(20),
    turn_4h varchar(20),
    turn_6h varchar(20),
    turn_8h varchar(20),
    turn_10h varchar(20),
    turn_12h varchar(20)
);

CREATE TABLE IF NOT EXISTS er_physician_assessment (
    pt_no bigint NOT NULL REFERENCES patient,
    opn_key bigint PRIMARY KEY REFERENCES visit,
    erc_examtime varchar(20),
    erc_othcadrisk varchar(200),
    erc_labother varchar(400),
    erc_ecg char(1),
    erc_ecginterpretation varchar(400),
    erc_xray char(1),
    erc_xrayinterpretation varchar(400)
);

CREATE TABLE IF NOT EXISTS er_medicine (
    erm_slno bigserial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES visit,
    itemcode varchar(20) NOT NULL REFERENCES medicine,
    dosage varchar(50),
    route varchar(50),
    do_code varchar(10) REFERENCES doctor,
    edittime timestamp,
    checkedby varchar(10) REFERENCES users,
    givenby varchar(10) REFERENCES users,
    giventime timestamp
);

CREATE TABLE IF NOT EXISTS doctor_reference (
    ref_slno bigserial PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    ip_no varchar(20) REFERENCES admission,
    reqdoc_code varchar(10) NOT NULL REFERENCES doctor,
    doctorto_code varchar(10) NOT NULL REFERENCES doctor,
    vreqtodate timestamp NOT NULL,
    visitremarks varchar(2000),
    replyremark varchar(2000),
    reqtype varchar(50),
    visittype varchar(50)
);
