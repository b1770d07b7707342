-- Schema of the clinic database that DLL_Personal_Setting reads and writes.
CREATE DATABASE IF NOT EXISTS tcma CHARACTER SET utf8mb4 COLLATE utf8mb4_bin;
USE tcma;

CREATE TABLE cmp_word_frequency (
  cmpWord_id INT AUTO_INCREMENT PRIMARY KEY,
  staff_id VARCHAR(20) NOT NULL,
  cmpWord_type VARCHAR(50) NOT NULL,
  cmpWord_content VARCHAR(500) NOT NULL
);

CREATE TABLE herb_brand (
  herb_brand_id INT PRIMARY KEY,
  herb_brand VARCHAR(100) NOT NULL,
  herb_brand_sc VARCHAR(100),
  herb_brand_en VARCHAR(100),
  herb_brand_default TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE herb (
  herb_id VARCHAR(20) PRIMARY KEY,
  herb_chi_name VARCHAR(100) NOT NULL,
  herb_chi_name_sc VARCHAR(100),
  herb_eng_name_lt VARCHAR(100),
  herb_eng_name_py VARCHAR(100),
  herb_brand_id INT NOT NULL REFERENCES herb_brand (herb_brand_id),
  herb_type TINYINT(1) NOT NULL DEFAULT 1,
  herb_pres_unit VARCHAR(20) NOT NULL
);

CREATE TABLE current_stock (
  herb_id VARCHAR(20) PRIMARY KEY REFERENCES herb (herb_id),
  currentStk_herb_stk DECIMAL(12,2) NOT NULL DEFAULT 0
);

CREATE TABLE pres_method (
  presMethod_id INT PRIMARY KEY,
  presMethod_order INT NOT NULL DEFAULT 0,
  presMethod_name_tc VARCHAR(50),
  presMethod_name_sc VARCHAR(50),
  presMethod_name_en VARCHAR(50)
);

CREATE TABLE dict_set (
  dictSet_id INT PRIMARY KEY,
  dictSet_type VARCHAR(50) NOT NULL,
  dictSet_name VARCHAR(100) NOT NULL
);

CREATE TABLE function_info (
  function_id INT PRIMARY KEY,
  function_name VARCHAR(100) NOT NULL
);

CREATE TABLE personal_setting (
  staff_id VARCHAR(20) PRIMARY KEY,
  location_id VARCHAR(10) NOT NULL,
  setting_item_order INT NOT NULL DEFAULT 0,
  setting_item_sequence INT NOT NULL DEFAULT 0,
  setting_item_eng_name VARCHAR(2) NOT NULL DEFAULT 'py'
);

CREATE TABLE cmp_Formula_group (
  cmpFormulaGrp_id VARCHAR(20) PRIMARY KEY,
  staff_id VARCHAR(20) NOT NULL,
  cmpFormulaGrp_name VARCHAR(100),
  cmpFormulaGrp_order INT,
  create_by VARCHAR(20), create_dt DATETIME, update_by VARCHAR(20), update_dt DATETIME
);

CREATE TABLE cmp_Formula (
  cmpFormula_id VARCHAR(20) PRIMARY KEY,
  cmpFormulaGrp_id VARCHAR(20) NOT NULL REFERENCES cmp_Formula_group (cmpFormulaGrp_id) ON DELETE CASCADE,
  cmpFormula_name VARCHAR(100),
  cmpFormula_stk_no INT,
  cmpFormula_pinyin VARCHAR(50),
  cmpFormula_remark VARCHAR(500),
  cmpFormula_order INT,
  create_by VARCHAR(20), create_dt DATETIME, update_by VARCHAR(20), update_dt DATETIME
);

CREATE TABLE cmp_Formula_detail (
  cmpFormula_id VARCHAR(20) NOT NULL REFERENCES cmp_Formula (cmpFormula_id) ON DELETE CASCADE,
  herb_id VARCHAR(20) NOT NULL,
  cmpFormulaDtl_name_tc VARCHAR(100), cmpFormulaDtl_name_sc VARCHAR(100),
  cmpFormulaDtl_name_en_lt VARCHAR(100), cmpFormulaDtl_name_en_py VARCHAR(100),
  cmpFormulaDtl_brand_tc VARCHAR(100), cmpFormulaDtl_brand_sc VARCHAR(100), cmpFormulaDtl_brand_en VARCHAR(100),
  cmpFormulaDtl_combo INT, cmpFormulaDtl_combo_txt VARCHAR(20),
  cmpFormulaDtl_qty DECIMAL(10,2),
  cmpFormulaDtl_unit_tc VARCHAR(20), cmpFormulaDtl_unit_sc VARCHAR(20), cmpFormulaDtl_unit_en VARCHAR(20),
  cmpFormulaDtl_ratio DECIMAL(10,2),
  cmpFormulaDtl_remark VARCHAR(100),
  cmpFormulaDtl_weight DECIMAL(10,2),
  cmpFormulaDtl_disp_cost DECIMAL(10,2),
  cmpFormulaDtl_exp_day_cost DECIMAL(10,2),
  cmpFormulaDtl_order INT,
  cmpFormulaDtl_dispense TINYINT(1),
  create_by VARCHAR(20), create_dt DATETIME, update_by VARCHAR(20), update_dt DATETIME,
  PRIMARY KEY (cmpFormula_id, herb_id)
);

CREATE TABLE acup_group (
  acupGrp_id INT PRIMARY KEY,
  acupGrp_name_tc VARCHAR(50), acupGrp_name_sc VARCHAR(50), acupGrp_name_en VARCHAR(50)
);

CREATE TABLE acup_main (
  acupMain_id INT PRIMARY KEY,
  acupGrp_id INT NOT NULL REFERENCES acup_group (acupGrp_id),
  acupMain_name_tc VARCHAR(50), acupMain_name_sc VARCHAR(50), acupMain_name_en VARCHAR(50),
  acupMain_pinyin VARCHAR(50),
  acupMain_stk_no INT
);

CREATE TABLE cmp_acupoint_group (
  cmpAcupGrp_id VARCHAR(20) PRIMARY KEY,
  staff_id VARCHAR(20) NOT NULL,
  cmpAcupGrp_name VARCHAR(100),
  cmpAcupGrp_order INT,
  create_by VARCHAR(20), create_dt DATETIME, update_by VARCHAR(20), update_dt DATETIME
);

CREATE TABLE cmp_acupoint (
  cmpAcup_id VARCHAR(20) PRIMARY KEY,
  cmpAcupGrp_id VARCHAR(20) NOT NULL REFERENCES cmp_acupoint_group (cmpAcupGrp_id) ON DELETE CASCADE,
  cmpAcup_name VARCHAR(100),
  cmpAcup_stk_no INT,
  cmpAcup_pinyin VARCHAR(50),
  cmpAcup_remark VARCHAR(500),
  cmpAcup_order INT,
  create_by VARCHAR(20), create_dt DATETIME, update_by VARCHAR(20), update_dt DATETIME
);

CREATE TABLE cmp_acupoint_detail (
  cmpAcup_id VARCHAR(20) NOT NULL REFERENCES cmp_acupoint (cmpAcup_id) ON DELETE CASCADE,
  cmpAcupDtl_id INT NOT NULL,
  cmpAcupDtl_grp_id INT, cmpAcupDtl_main_id INT,
  cmpAcupDtl_grp_tc VARCHAR(50), cmpAcupDtl_grp_sc VARCHAR(50), cmpAcupDtl_grp_en VARCHAR(50),
  cmpAcupDtl_main_tc VARCHAR(50), cmpAcupDtl_main_sc VARCHAR(50), cmpAcupDtl_main_en VARCHAR(50),
  cmpAcupDtl_order INT,
  create_by VARCHAR(20), create_dt DATETIME, update_by VARCHAR(20), update_dt DATETIME,
  PRIMARY KEY (cmpAcup_id, cmpAcupDtl_id)
);
