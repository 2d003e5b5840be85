-- The example database: the tables that the handler queries, and their rows.
CREATE TABLE dt_action_level_parameter (action_level_code TEXT, param_code TEXT, fraction TEXT, matrix TEXT, unit TEXT, warning_level REAL, warning_level_min REAL);
CREATE TABLE rt_unit_conversion_factor (reported_unit TEXT, target_unit TEXT, conversion_factor REAL);
CREATE TABLE dt_location (facility_id INTEGER, sys_loc_code TEXT);
CREATE TABLE dt_sample (facility_id INTEGER, sys_sample_code TEXT, sample_date TEXT);
INSERT INTO dt_action_level_parameter VALUES
  ('LB_PIERINA', '7440-50-8', 'T', 'WG', 'mg/L', 0.2, NULL),
  ('LB_PIERINA', '14797-55-8', 'T', 'WG', 'ug/L', 5000, 100),
  ('LB_PIERINA', 'COND_CAMPO', 'N', 'WG', 'mS/cm', 1.2, 0.1),
  ('LB_PIERINA', 'pH_CAMPO', 'N', 'WG', 'Unidad de pH', 8.5, 6.5),
  ('LB_PIERINA', 'TEMP_A', 'N', NULL, 'C', 30, -5);
INSERT INTO rt_unit_conversion_factor VALUES ('uS/cm', 'mS/cm', 0.001), ('mg/L', 'ug/L', 1000);
INSERT INTO dt_location VALUES (1, 'PZ-01'), (1, 'LN-01');
INSERT INTO dt_sample VALUES (1, 'S-001', '2026-11-10 08:30:00'), (1, 'S-003', '2026-11-09 07:00:00');
