-- 資料庫結構（SQL Server 與 stubs/SqlServer 替代品皆可執行）
DROP TABLE IF EXISTS ActMainAssDep;
DROP TABLE IF EXISTS ActDetail;
DROP TABLE IF EXISTS ActMain;
DROP TABLE IF EXISTS DepPlanOutlay;
DROP TABLE IF EXISTS DepPlan;
DROP TABLE IF EXISTS BizName;
DROP TABLE IF EXISTS BgtSource;
DROP TABLE IF EXISTS AccKind;
DROP TABLE IF EXISTS Dep;

-- 單位（有效期間）
CREATE TABLE Dep (depCode VARCHAR(10) PRIMARY KEY, depName VARCHAR(50) NOT NULL, depSDate DATE NOT NULL, depEDate DATE NULL);
-- 科目
CREATE TABLE AccKind (akdCode VARCHAR(10) PRIMARY KEY, akdName VARCHAR(50) NOT NULL);
-- 經費來源（年度）
CREATE TABLE BgtSource (bgsYear INT NOT NULL, bgsCode VARCHAR(10) NOT NULL, bgsName VARCHAR(50) NOT NULL, PRIMARY KEY (bgsYear, bgsCode));
-- 業務名稱（年度）
CREATE TABLE BizName (bizYear INT NOT NULL, bizCode VARCHAR(10) NOT NULL, bizName VARCHAR(50) NOT NULL, PRIMARY KEY (bizYear, bizCode));
-- 單位計畫（年度、單位、有效期間）
CREATE TABLE DepPlan (plnYear INT NOT NULL, plnCode VARCHAR(10) NOT NULL, plnName VARCHAR(50) NOT NULL, depCode VARCHAR(10) NOT NULL,
    plnSDate DATE NOT NULL, plnEDate DATE NULL, PRIMARY KEY (plnYear, plnCode, depCode));
-- 計畫用途別
CREATE TABLE DepPlanOutlay (codCodeVer INT NOT NULL, depCode VARCHAR(10) NOT NULL, plnCode VARCHAR(10) NOT NULL,
    oulOutlayCode VARCHAR(10) NOT NULL, oulOutlayName VARCHAR(50) NOT NULL, PRIMARY KEY (codCodeVer, depCode, plnCode, oulOutlayCode));
-- 傳票主檔
CREATE TABLE ActMain (acmYear INT NOT NULL, acmNo INT NOT NULL, acmWordNum VARCHAR(20) NOT NULL, acmMonth INT NOT NULL, acmDate DATE NOT NULL,
    acmWorkUnitNo VARCHAR(10) NOT NULL, acmWorkUserNo VARCHAR(20) NULL, acmEtcPayment VARCHAR(1) NULL, acmProdLevelKind VARCHAR(1) NULL,
    acmProdVisaKind VARCHAR(1) NULL, acmProdKind VARCHAR(1) NULL, acmMemo VARCHAR(100) NULL, acmMoney DECIMAL(14, 2) NOT NULL,
    acmPayName VARCHAR(50) NULL, acmPassFlag VARCHAR(1) NULL, PRIMARY KEY (acmYear, acmNo));
-- 傳票明細
CREATE TABLE ActDetail (acvYear INT NOT NULL, acvNo INT NOT NULL, acvSeq INT NOT NULL, acvAccKind VARCHAR(10) NULL, acvBgtSourceCode VARCHAR(10) NULL,
    acvBgtDepCode VARCHAR(10) NULL, acvPrePayFlag VARCHAR(1) NULL, acvMemo VARCHAR(100) NULL, acvMoney DECIMAL(14, 2) NOT NULL,
    acvPlanCode VARCHAR(10) NULL, acvOutlayCode VARCHAR(10) NULL, acvPlanCodePN VARCHAR(10) NULL, acvOutlayCodePN VARCHAR(10) NULL, acvBizCode VARCHAR(10) NULL,
    PRIMARY KEY (acvYear, acvNo, acvSeq), FOREIGN KEY (acvYear, acvNo) REFERENCES ActMain (acmYear, acmNo));
-- 傳票的可核銷單位
CREATE TABLE ActMainAssDep (acmYear INT NOT NULL, acmNo INT NOT NULL, acmAssSeq INT NOT NULL, acmAssDepCode VARCHAR(10) NOT NULL REFERENCES Dep (depCode),
    acmAssDepName VARCHAR(50) NULL, acmAssMoney DECIMAL(14, 2) NULL, acmAssMemo VARCHAR(100) NULL, acmUpdTime DATETIME NOT NULL,
    acmUpdUser VARCHAR(20) NULL, PRIMARY KEY (acmYear, acmNo, acmAssSeq), FOREIGN KEY (acmYear, acmNo) REFERENCES ActMain (acmYear, acmNo));
