-- A QC item with some history, so a fresh database serves a chart (wsSPC.LoadVarQCItemChartData):
-- QC item QC-DEMO, chart F00000001 (Xbar-R, sample size 5, factor MachineNo = M01), one limit period from
-- 2026-01-01 (trend, X-bar, R), and 10 subgroups of 5 readings taken hourly from 2026-01-01 08:00.
INSERT INTO QCChartBasis (QCItemNo, FactorSerial, SampleSize) VALUES ('QC-DEMO', 'F00000001', 5);
INSERT INTO QCChartFactor (FactorSerial, FactorNo, FactorValue) VALUES ('F00000001', 'MachineNo', 'M01');
INSERT INTO QCChartDetailLog (FactorSerial, StartTime, SPCID, US, LS, UCL, CL, LCL) VALUES
  ('F00000001', '2026-01-01 00:00:00', 0, 10.5, 9.5, 10.3, 10.0, 9.7),
  ('F00000001', '2026-01-01 00:00:00', 1, 10.5, 9.5, 10.14, 10.0, 9.86),
  ('F00000001', '2026-01-01 00:00:00', 2, NULL, NULL, 0.5, 0.24, 0);
INSERT INTO SPCVarFactorOnLine (FactorSerial, SPCSerial, QCItemNo, Creator, CreateDate, LotNo, ERFNo, GSPCSerial)
  SELECT 'F00000001', 'S' || lpad(s::text, 8, '0'), 'QC-DEMO', 'IMES',
         timestamp '2026-01-01 08:00:00' + s * interval '1 hour', 'LOT' || lpad(s::text, 4, '0'), NULL, NULL
  FROM generate_series(1, 10) s;
INSERT INTO SPCVarDetailOnLine (FactorSerial, SPCSerial, QCItemNo, SerialNo, TestValue, CreateDate, ComponentNo)
  SELECT 'F00000001', 'S' || lpad(s::text, 8, '0'), 'QC-DEMO', n, 10 + ((s * 7 + n * 3) % 9 - 4) * 0.04,
         timestamp '2026-01-01 08:00:00' + s * interval '1 hour', NULL
  FROM generate_series(1, 10) s, generate_series(1, 5) n;
-- == MESSeries sample (MESSeries/sample.xml) ==
-- A second QC item: QC-DEMO2, chart F00000002 (Xbar-S, sample size 4, factor MachineNo = M02), one limit period from
-- 2026-01-01 (trend, X-bar, S), and 8 subgroups (S00000101...) of 4 readings taken hourly from 2026-01-02 08:00.
INSERT INTO QCChartBasis (QCItemNo, FactorSerial, SampleSize) VALUES ('QC-DEMO2', 'F00000002', 4);
INSERT INTO QCChartFactor (FactorSerial, FactorNo, FactorValue) VALUES ('F00000002', 'MachineNo', 'M02');
INSERT INTO QCChartDetailLog (FactorSerial, StartTime, SPCID, US, LS, UCL, CL, LCL) VALUES
  ('F00000002', '2026-01-01 00:00:00', 0, 5.5, 4.5, 5.3, 5.0, 4.7),
  ('F00000002', '2026-01-01 00:00:00', 1, 5.5, 4.5, 5.15, 5.0, 4.85),
  ('F00000002', '2026-01-01 00:00:00', 3, NULL, NULL, 0.15, 0.066, 0);
INSERT INTO SPCVarFactorOnLine (FactorSerial, SPCSerial, QCItemNo, Creator, CreateDate, LotNo, ERFNo, GSPCSerial)
  SELECT 'F00000002', 'S' || lpad((100 + s)::text, 8, '0'), 'QC-DEMO2', 'IMES',
         timestamp '2026-01-02 08:00:00' + s * interval '1 hour', 'LOT2' || lpad(s::text, 3, '0'), NULL, NULL
  FROM generate_series(1, 8) s;
INSERT INTO SPCVarDetailOnLine (FactorSerial, SPCSerial, QCItemNo, SerialNo, TestValue, CreateDate, ComponentNo)
  SELECT 'F00000002', 'S' || lpad((100 + s)::text, 8, '0'), 'QC-DEMO2', n, 5 + ((s * 5 + n * 3) % 7 - 3) * 0.03,
         timestamp '2026-01-02 08:00:00' + s * interval '1 hour', NULL
  FROM generate_series(1, 8) s, generate_series(1, 4) n;
-- == end MESSeries sample ==
-- == 029's settings (tb_system_config): the page size of paged queries that give none of their own ==
INSERT INTO tb_system_config (project_name, config_name, config_value) VALUES ('COMMON', 'PageDisplaySize', 10);
