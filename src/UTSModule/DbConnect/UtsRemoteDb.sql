-- The remote databases (MariaDB or MySQL): the public database `uts_manage` and the customer's
-- private database `uts_customer`, with the stored procedures the program calls and the rows it
-- needs to start. Load it as an administrator:  mariadb -u root < UtsRemoteDb.sql
-- The licence names the private database; a test or a try sets UtsDb.RemotePrivateDb to it.

CREATE DATABASE IF NOT EXISTS `uts_manage` DEFAULT CHARACTER SET utf8mb4;
USE `uts_manage`;

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_User` (
  `ID` int(11) NOT NULL AUTO_INCREMENT,
  `UserName` varchar(64) NOT NULL,
  `Password` varchar(32) NOT NULL COMMENT 'MD5(MD5(password)), upper-case hex',
  `CompanyID` int(11) NOT NULL DEFAULT 0,
  `CreateTime` datetime NOT NULL DEFAULT current_timestamp(),
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp(),
  `Mobile` varchar(32) DEFAULT NULL,
  `WeiXin` varchar(64) DEFAULT NULL,
  `Email` varchar(128) DEFAULT NULL,
  `IsValid` tinyint(4) NOT NULL DEFAULT 1,
  PRIMARY KEY (`ID`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8;

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_ErrCode` (
  `ErrCode` varchar(16) NOT NULL,
  `ErrMsg` varchar(254) DEFAULT NULL,
  `ErrColor` varchar(8) NOT NULL DEFAULT 'FFFFFF' COMMENT 'RGB as hex',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp(),
  PRIMARY KEY (`ErrCode`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8;

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_TestPlanTips` (
  `ID` int(11) NOT NULL AUTO_INCREMENT,
  `ColName` varchar(64) NOT NULL,
  `ColType` varchar(64) DEFAULT NULL,
  `ColDesc` varchar(254) DEFAULT NULL,
  `ColValue` varchar(254) DEFAULT NULL,
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp(),
  PRIMARY KEY (`ID`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8;

-- The command catalogue, laid out the way TestCmd.InitCommand reads a row: ParamCount, then
-- ParamDesc/Type/Lower/Upper/Value numbered from 1 (up to 9, the most a command takes).
CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_UtsCmdList` (
  `ID` int(11) NOT NULL AUTO_INCREMENT,
  `CmdType` varchar(64) NOT NULL,
  `CmdName` varchar(64) NOT NULL,
  `CmdDesc` varchar(254) DEFAULT NULL,
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp(),
  `ParamCount` int(11) NOT NULL DEFAULT 0,
  `ParamDesc1` text, `ParamType1` text, `ParamLower1` text, `ParamUpper1` text, `ParamValue1` text,
  `ParamDesc2` text, `ParamType2` text, `ParamLower2` text, `ParamUpper2` text, `ParamValue2` text,
  `ParamDesc3` text, `ParamType3` text, `ParamLower3` text, `ParamUpper3` text, `ParamValue3` text,
  `ParamDesc4` text, `ParamType4` text, `ParamLower4` text, `ParamUpper4` text, `ParamValue4` text,
  `ParamDesc5` text, `ParamType5` text, `ParamLower5` text, `ParamUpper5` text, `ParamValue5` text,
  `ParamDesc6` text, `ParamType6` text, `ParamLower6` text, `ParamUpper6` text, `ParamValue6` text,
  `ParamDesc7` text, `ParamType7` text, `ParamLower7` text, `ParamUpper7` text, `ParamValue7` text,
  `ParamDesc8` text, `ParamType8` text, `ParamLower8` text, `ParamUpper8` text, `ParamValue8` text,
  `ParamDesc9` text, `ParamType9` text, `ParamLower9` text, `ParamUpper9` text, `ParamValue9` text,
  PRIMARY KEY (`ID`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8;

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_DataServiceList` (
  `ID` int(11) NOT NULL AUTO_INCREMENT,
  `LicenseID` int(11) DEFAULT NULL,
  `LicenseValidDateTime` datetime DEFAULT NULL,
  `CompanyName` varchar(254) DEFAULT NULL,
  `TerminalOS` varchar(254) DEFAULT NULL,
  `TerminalType` varchar(64) DEFAULT NULL,
  `TerminalName` varchar(254) DEFAULT NULL,
  `TerminalAlias` varchar(254) DEFAULT NULL,
  `TerminalMAC` varchar(64) DEFAULT NULL,
  `ProcessorId` varchar(64) DEFAULT NULL,
  `ServiceVersion` varchar(64) DEFAULT NULL,
  `ServiceRegisterDateTime` datetime DEFAULT NULL,
  `ServiceLastActiveDateTime` datetime DEFAULT NULL,
  `ServiceValid` tinyint(4) DEFAULT NULL,
  `IsOnline` tinyint(4) DEFAULT NULL,
  `ServiceOnlineDateTime` datetime DEFAULT NULL,
  `ErrMsg` text,
  `USVer` varchar(64) DEFAULT NULL,
  `USIsOnline` tinyint(4) DEFAULT NULL,
  `USErrMsg` text,
  `BarnchNet` varchar(254) DEFAULT NULL,
  `Roles` varchar(254) DEFAULT NULL,
  `IsDBProxyConn` tinyint(4) DEFAULT NULL,
  `CacheCount` int(11) DEFAULT NULL,
  `NetworkNeiborhood` text,
  PRIMARY KEY (`ID`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8;

-- AppListTable.CreateTableString and AppLogTable.CreateTableString
Create Table If Not Exists `TBL_UTS_Manage_AppList` (
  `ID` int(11) NOT NULL AUTO_INCREMENT ,
  `ServiceID` int(11) DEFAULT NULL ,
  `AppName` varchar(254) DEFAULT NULL ,
  `AppVersion` varchar(64) DEFAULT NULL ,
  `LastInfomation` varchar(254) DEFAULT NULL ,
  `RegisterDateTime` DateTime DEFAULT NULL ,
  `LastActiveDateTime` DateTime DEFAULT NULL ,
  `Remark` text DEFAULT NULL ,
  PRIMARY KEY (`ID`)
);
Create Table If Not Exists `TBL_UTS_Manage_AppLog` (
  `ID` int(11) NOT NULL AUTO_INCREMENT ,
  `ServiceID` int(11) DEFAULT NULL ,
  `AppName` varchar(254) DEFAULT NULL ,
  `AppVersion` varchar(64) DEFAULT NULL ,
  `ProjectName` varchar(64) DEFAULT NULL ,
  `StationName` varchar(64) DEFAULT NULL ,
  `TestPlan` varchar(254) DEFAULT NULL ,
  `DateTime` DateTime DEFAULT NULL ,
  `LogType` varchar(32) DEFAULT NULL ,
  `LogText` text DEFAULT NULL ,
  PRIMARY KEY (`ID`)
);

DELIMITER //
-- Registers an app on a data service, or refreshes its version and active time when it is there:
-- the remote side of AppRegister.RegisterApp, replayed from the cache when it was offline.
CREATE PROCEDURE IF NOT EXISTS `RegisterApp`(IN pServiceID int, IN pAppName varchar(254), IN pAppVersion varchar(64), IN pDateTime datetime)
BEGIN
  IF EXISTS (SELECT 1 FROM `TBL_UTS_Manage_AppList` WHERE `ServiceID` = pServiceID AND `AppName` = pAppName) THEN
    UPDATE `TBL_UTS_Manage_AppList` SET `AppVersion` = pAppVersion, `LastActiveDateTime` = pDateTime
      WHERE `ServiceID` = pServiceID AND `AppName` = pAppName;
  ELSE
    INSERT INTO `TBL_UTS_Manage_AppList` (`ServiceID`, `AppName`, `AppVersion`, `RegisterDateTime`, `LastActiveDateTime`)
      VALUES (pServiceID, pAppName, pAppVersion, pDateTime, pDateTime);
  END IF;
END //
DELIMITER ;

INSERT INTO `TBL_UTS_Manage_User` (`UserName`, `Password`, `CompanyID`, `IsValid`) VALUES
('admin', '74D839D98630E280DF752E8939454A6B', 1, 1);

INSERT INTO `TBL_UTS_Manage_ErrCode` (`ErrCode`, `ErrMsg`, `ErrColor`) VALUES
('E000', '测试通过', '00FF00'),
('E001', '测试失败', 'FF0000'),
('E002', '通讯超时', 'FF8000');

-- The plan tips: one row per column of the station plan grid.
INSERT INTO `TBL_UTS_Manage_TestPlanTips` (`ColName`, `ColType`, `ColDesc`) VALUES
('Step', 'Integer', '步骤行号'),
('Pause', 'Boolean', '步骤暂停'),
('Action', 'Boolean', '执行动作'),
('Result', 'String', '测试记录'),
('LowerLimit', 'String', '下限'),
('UpperLimit', 'String', '上限'),
('TimeElapsed', 'Integer', '持续时间'),
('Label', 'String', '标签'),
('Description', 'String', '说明'),
('ControlType', 'String', '控制'),
('CommandType', 'String', '命令类型'),
('Command', 'String', '命令'),
('Parameters', 'String', '参数'),
('Retry', 'Integer', '重试次数'),
('RetryInterval', 'Integer', '重试间隔'),
('SaveToDb', 'Boolean', '保存数据'),
('RecordName', 'String', '记录名称'),
('ErrorCode', 'String', '故障代码'),
('ErrorMessage', 'String', '故障描述');

-- The command catalogue: one row per command the command managers dispatch, with its parameters
-- in the order the executor reads them.
INSERT INTO `TBL_UTS_Manage_UtsCmdList` (`CmdType`, `CmdName`, `CmdDesc`, `ParamCount`, `ParamDesc1`, `ParamDesc2`, `ParamDesc3`, `ParamDesc4`, `ParamDesc5`, `ParamDesc6`, `ParamDesc7`, `ParamDesc8`, `ParamDesc9`) VALUES
('System', 'Check_UTS_Platform', '检查UTS平台要求', 1, '是否允许在当前平台测试(False或0为不允许)', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'Check_UTS_Version', '检查UTS版本', 3, '主版本号', '次版本号', '修订号', NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'Show_TipImage', '显示提示图像', 1, '图像路径(以/开头时在站包资源目录下)', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'Show_InputBox', '显示信息输入框', 8, '提示词', '标题', '默认值', '单模式包含(下限)', '单模式包含(上限)', '字符串最小长度', '字符串最大长度', '逐字符测试模式', NULL),
('System', 'Show_MessageBox', '显示提示消息', 4, '消息内容', '消息类型(0:OkOnly,4:YesNo)', '标题', '期望返回值(Yes/No)', NULL, NULL, NULL, NULL, NULL),
('System', 'Delay_mS', '延时', 1, '延时时间(ms)', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'Show_Tips', '显示提示信息', 8, '提示文字', '背景色', '字体色', '字体名称', '字号', '粗体', '显示模式', '模式参数', NULL),
('System', 'Get_DB_Data', '从本地或者远程数据库读取数据', 5, '查询类型(1:远程,其他:本地)', '数据库名', '表名', '列名', '条件', NULL, NULL, NULL, NULL),
('System', 'Call', '调用模块', 3, '模块名', '变量名(:分隔)', '变量值(:分隔)', NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'GetRecord', '读取SN总表字段', 3, '当前SN', '字段名', '模式(Local:0,Remote:1,Both:2)', NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'SetRecord', '设置SN总表字段', 3, '当前SN', '字段名', '字段值', NULL, NULL, NULL, NULL, NULL, NULL),
('System', 'CombindRecord', '命令修改的记录,同时修改多个字段', 3, '当前SN', '从哪个SN取数据', '字段名(:分隔)', NULL, NULL, NULL, NULL, NULL, NULL),
('Process', 'Proc_Execute', '外部程序执行命令', 5, '文件名称', '文件参数', '等待时间(ms,0为不限)', '读取流(1:标准错误,其他:标准输出)', '输出须包含的文本', NULL, NULL, NULL, NULL),
('ComPort', 'Config_Comm_Alias', '重命名串口名称', 2, '串口名', '串口别名', NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('ComPort', 'Open_CommPort', '打开串口', 3, '串口名', '波特率,校验位,数据位,停止位', '超时(ms)', NULL, NULL, NULL, NULL, NULL, NULL),
('ComPort', 'Close_CommPort', '关闭串口', 1, '串口名', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('ComPort', 'Close_All_CommPort', '关闭所有串口', 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('ComPort', 'Comm_Write', '串口通讯写命令', 4, '串口名', '发送内容', '发送类型(String,StringAndCrlf,ByteString)', '延时发送(1:是)', NULL, NULL, NULL, NULL, NULL),
('ComPort', 'Comm_Read', '串口读取', 6, '串口名', '超时(ms)', '处理类型', '表达式', '下限', '上限', NULL, NULL, NULL),
('ComPort', 'Comm_Write_Read', '串口通讯写读命令', 8, '串口名', '发送内容', '发送类型', '超时(ms)', '处理类型', '表达式', '下限', '上限', NULL),
('ComPort', 'Get_CommPort', '查询可用串口名称', 9, '串口别名', '串口参数', '探测发送内容', '发送类型', '超时(ms)', '处理类型', '表达式', '下限', '上限'),
('UtsComPort', 'UTS_Write_Text', '发送命令', 3, '接收地址', '命令', '参数', NULL, NULL, NULL, NULL, NULL, NULL),
('UtsComPort', 'UTS_WR_Text_String', '读取通用模式命令(字符串)', 8, '接收地址', '命令', '参数(带占位符的十六进制字符串)', '超时(ms)', '下限', '上限', '长度范围(min,max)', '逐字符模式', NULL),
('UtsComPort', 'UTS_WR_Text_Integer', '读取通用模式命令(整数)', 6, '接收地址', '命令', '参数(带占位符的十六进制字符串)', '超时(ms)', '下限', '上限', NULL, NULL, NULL),
('UtsComPort', 'UTS_WR_Text_Double', '读取通用模式命令(小数)', 8, '接收地址', '命令', '参数(带占位符的十六进制字符串)', '超时(ms)', '下限', '上限', '第二下限', '第二上限', NULL),
('UtsComPort', 'UTS_WR_Text_Byte', '读取通用模式命令(字节)', 7, '接收地址', '命令', '参数(带占位符的十六进制字符串)', '超时(ms)', '表达式(:分隔)', '下限(:分隔)', '上限(:分隔)', NULL, NULL),
('Converter', 'GetString', '获取字符串', 1, '字符串', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('Converter', 'GetUTF8String', '十六进制字节转UTF8字符串', 3, '十六进制字节(空格分隔)', '起始索引', '长度', NULL, NULL, NULL, NULL, NULL, NULL),
('Converter', 'GetValue', '通过表达式计算为一个数字', 1, '表达式', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('Converter', 'GetBoolean', '通过表达式计算为布尔值', 1, '表达式', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
('Converter', 'SubString', '截取字符串', 3, '源字符串', '起始', '长度', NULL, NULL, NULL, NULL, NULL, NULL),
('Converter', 'FormatString', '格式化字符串', 8, '源字符串', '格式模式(1:分割对齐重组,2:分割取元素,3:逐字符检查)', '分割符', '固定长度', '元素转换模式', '长度格式', '连接符', '输出字符串', NULL),
('Converter', 'Compare', '比对命令', 4, '结果值', '比对类型(1-6)', '下限', '上限', NULL, NULL, NULL, NULL, NULL);

CREATE DATABASE IF NOT EXISTS `uts_customer` DEFAULT CHARACTER SET utf8mb4;
USE `uts_customer`;

-- The customer tables as their CreateTableString methods define them. The per-station test-log
-- tables (TBL_<project>_<station>_TestLog) are created when a station is released.
CREATE TABLE If Not Exists `TBL_Project` (
  `ID` int(11) Not NULL AUTO_INCREMENT,
  `ProductTypeID` int(11) Not NULL,
  `ProjectName` varchar(64) Not NULL,
  `Description` varchar(64) DEFAULT NULL,
  `UserID` int(11) Not NULL,
  `CreateTime` datetime NOT NULL DEFAULT current_timestamp(),
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `EolDate` datetime DEFAULT NULL,
  `Remark` varchar(255) DEFAULT NULL,
  `ImageName` varchar(255) DEFAULT NULL,
  `PreviewImage` mediumblob DEFAULT NULL,
  `Price` float(10,2) DEFAULT NULL,
  `Currency` varchar(10) DEFAULT NULL,
  `IsValid` tinyint(4) DEFAULT 1,
  `SnType` int(11) NOT NULL DEFAULT 1,
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_StationList` (
  `ID` int(11) NOT NULL AUTO_INCREMENT COMMENT '工艺站索引',
  `ProjectID` int(11) NOT NULL COMMENT '项目ID',
  `StationName` varchar(128) NOT NULL COMMENT '工艺站名',
  `StationType` varchar(128) NOT NULL COMMENT '工艺站类型',
  `ArtworkOrder` int(11) NOT NULL COMMENT '测试站位序号',
  `SnListOrder` int(11) NOT NULL COMMENT 'SN总表序号',
  `StationDesc` varchar(128) DEFAULT NULL COMMENT '站位描述',
  `LastUpdateDate` datetime DEFAULT NULL COMMENT '最后一次更新日期时间',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `LogTableName` varchar(128) DEFAULT NULL COMMENT '测试记录表名',
  `PreviewImage` mediumblob DEFAULT NULL COMMENT '预览图片',
  `Remark` varchar(128) DEFAULT NULL COMMENT ' 备注',
  `PacketName` varchar(128) DEFAULT NULL COMMENT '最新测试包名',
  `PacketMd5` varchar(32) DEFAULT NULL COMMENT '测试站包MD5值',
  `Isvalid` tinyint(4) not NULL DEFAULT 1 COMMENT '是否有效',
  `SnType` int(11) not NULL DEFAULT 1,
  `EditPwd` varchar(32) DEFAULT NULL COMMENT '编辑密码',
  `ReleasePwd` varchar(32) DEFAULT NULL COMMENT '发布密码',
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_TP_Release_Log` (
  `ID` int(11) NOT NULL AUTO_INCREMENT COMMENT '工艺站包索引',
  `ProjectID` int(11) NOT NULL COMMENT '项目ID',
  `StationID` int(11) NOT NULL COMMENT '站位索引',
  `CreateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `Description` text NOT NULL COMMENT '版本说明',
  `Remark` varchar(128) DEFAULT NULL COMMENT ' 备注',
  `PacketName` varchar(128) NOT NULL COMMENT '工艺站包包名',
  `PacketMd5` varchar(32) NOT NULL COMMENT '工艺站包MD5值',
  `IsValid` tinyint(4) NOT NULL DEFAULT 1 COMMENT '是否有效',
  `UserID` int(11) NOT NULL COMMENT '登录用户索引',
  `UserName` varchar(254) NOT NULL COMMENT '登录用户名称',
  `PublicIP` varchar(64) NOT NULL COMMENT '发布电脑的公网IP',
  `ComputerName` varchar(254) NOT NULL COMMENT '发布电脑用户名',
  `SID` varchar(64) NOT NULL COMMENT '发布电脑的SID',
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_SnList` (
  `ID` int(11) NOT NULL AUTO_INCREMENT COMMENT 'ID',
  `OrderID` int(11) NOT NULL COMMENT '订单ID',
  `OrderInternalID` int(11) NOT NULL COMMENT '内部单ID',
  `ProductID` int(11) NOT NULL COMMENT '机型ID',
  `BarCode` varchar(64) NOT NULL COMMENT '机型ID',
  `CreateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `SnType` int(11) NOT NULL DEFAULT 1 COMMENT '条码生成类型',
  `AssemblySn` varchar(254) DEFAULT NULL COMMENT '被组装的条码集合',
  `AssemblyTime` datetime DEFAULT NULL COMMENT '被组装的时间',
  `S1` datetime DEFAULT NULL COMMENT '第1站测试时间',
  `S2` datetime DEFAULT NULL COMMENT '第2站测试时间',
  `S3` datetime DEFAULT NULL COMMENT '第3站测试时间',
  `S4` datetime DEFAULT NULL COMMENT '第4站测试时间',
  `S5` datetime DEFAULT NULL COMMENT '第5站测试时间',
  `S6` datetime DEFAULT NULL COMMENT '第6站测试时间',
  `S7` datetime DEFAULT NULL COMMENT '第7站测试时间',
  `S8` datetime DEFAULT NULL COMMENT '第8站测试时间',
  `S9` datetime DEFAULT NULL COMMENT '第9站测试时间',
  `S10` datetime DEFAULT NULL COMMENT '第10站测试时间',
  `S11` datetime DEFAULT NULL COMMENT '第11站测试时间',
  `S12` datetime DEFAULT NULL COMMENT '第12站测试时间',
  `Result1` tinyint(4) DEFAULT NULL COMMENT '第1站测试结果',
  `Result2` tinyint(4) DEFAULT NULL COMMENT '第2站测试结果',
  `Result3` tinyint(4) DEFAULT NULL COMMENT '第3站测试结果',
  `Result4` tinyint(4) DEFAULT NULL COMMENT '第4站测试结果',
  `Result5` tinyint(4) DEFAULT NULL COMMENT '第5站测试结果',
  `Result6` tinyint(4) DEFAULT NULL COMMENT '第6站测试结果',
  `Result7` tinyint(4) DEFAULT NULL COMMENT '第7站测试结果',
  `Result8` tinyint(4) DEFAULT NULL COMMENT '第8站测试结果',
  `Result9` tinyint(4) DEFAULT NULL COMMENT '第9站测试结果',
  `Result10` tinyint(4) DEFAULT NULL COMMENT '第10站测试结果',
  `Result11` tinyint(4) DEFAULT NULL COMMENT '第11站测试结果',
  `Result12` tinyint(4) DEFAULT NULL COMMENT '第12站测试结果',
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_OrderInternal` (
  `ID` int(11) NOT NULL AUTO_INCREMENT,
  `OrderID` int(11) NOT NULL COMMENT '订单ID',
  `CompanyID` int(11) NOT NULL COMMENT '订单所属公司索引',
  `ProductTypeID` int(11) NOT NULL COMMENT '产品类型索引',
  `ProductID` int(11) NOT NULL COMMENT '产品索引',
  `OrderStatus` int(11) NOT NULL COMMENT '订单状态',
  `InternalNo` varchar(64) NOT NULL COMMENT '内部单号',
  `CreateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `DeliveryTime` datetime DEFAULT NULL COMMENT '交货时间',
  `ObjectiveYield` int(11) DEFAULT NULL COMMENT '目标产量',
  `ObjectiveYieldTotal` int(11) DEFAULT NULL COMMENT '累计目标产量',
  `Station` varchar(64) DEFAULT NULL ,
  `BarCode` varchar(254) DEFAULT NULL ,
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_Orders` (
  `ID` int(11) NOT NULL AUTO_INCREMENT COMMENT '订单索引',
  `CompanyID` int(11) NOT NULL COMMENT '所属厂商索引',
  `ProductID` int(11) NOT NULL COMMENT '订单生产产品索引',
  `OrderNo` varchar(64) NOT NULL DEFAULT '' COMMENT '订单号',
  `OrderCount` int(11) NOT NULL DEFAULT 0 COMMENT '生产数量',
  `DeliveryTime` datetime DEFAULT NULL COMMENT '交货日期',
  `CreateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '订单生成日期',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `CostPrice` float DEFAULT NULL COMMENT '成本单价',
  `TransactPrice` float DEFAULT NULL COMMENT '销售单价',
  `OrderStatus` int(11) DEFAULT NULL COMMENT '订单状态',
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_RepairLog` (
  `ID` int(11) NOT NULL AUTO_INCREMENT COMMENT '维修日志索引',
  `ProductID` int(11) Not NULL COMMENT '维修产品索引',
  `StationID` int(11) Not NULL COMMENT '站位索引',
  `OrderID` int(11) Not NULL COMMENT '订单索引',
  `TestLogID` int(11) Not NULL COMMENT '测试记录索引',
  `DUT_SN` varchar(64) NOT NULL COMMENT '维修产品条码',
  `TestPlan` varchar(64) DEFAULT NULL COMMENT '测试流程名称',
  `FailSteps` varchar(254) DEFAULT NULL COMMENT '错误步骤',
  `FailMsg` varchar(254) DEFAULT NULL COMMENT '错误提示信息',
  `ErrCode` varchar(32) DEFAULT NULL COMMENT '产品错误代码',
  `RepairDate` datetime NOT NULL DEFAULT current_timestamp() COMMENT '维修产品日期',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `RepairType` int(11) NOT NULL COMMENT '维修类型索引',
  `RepairReason` int(11) NOT NULL COMMENT '维修原因索引',
  `RepairSource` int(11) NOT NULL COMMENT '维修来源索引',
  `DocuNumber` varchar(64) DEFAULT NULL COMMENT '返修来源订单号',
  `RepairComment` varchar(254) DEFAULT NULL COMMENT '维修人工注释',
  `RepairResult` int(11) NOT NULL DEFAULT 0 COMMENT '维修产品结果',
  `ProductImg1` varchar(64) DEFAULT NULL COMMENT '产品图像文件名1',
  `ProductImg2` varchar(64) DEFAULT NULL COMMENT '产品图像文件名2',
  `ProductImg3` varchar(64) DEFAULT NULL COMMENT '产品图像文件名3',
  `ProductImg4` varchar(64) DEFAULT NULL COMMENT '产品图像文件名4',
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_ProductTypes` (
  `ID` int(11) Not NULL AUTO_INCREMENT,
  `ProductType` varchar(255) Not NULL,
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `Remark` varchar(255) DEFAULT NULL,
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;
CREATE TABLE If Not Exists `TBL_ProductionLine` (
  `ID` int(11) NOT NULL AUTO_INCREMENT,
  `Name`  varchar(64) NOT NULL DEFAULT '' COMMENT '产线名',
  `Description` varchar(255) DEFAULT NULL COMMENT '工艺说明',
  `UpdateTime` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',
  `Remark` varchar(255) DEFAULT NULL COMMENT '备注',
  PRIMARY KEY (`ID`)
)ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;

DELIMITER //
-- Adds a test-log column as varchar(pLen), or widens an existing one that is narrower: the remote
-- side of CheckTestLogFiledToLocal, called by CheckTestLogFiledToRemote.
CREATE PROCEDURE IF NOT EXISTS `AlterTestLogFiled`(IN pDbName varchar(64), IN pTbName varchar(128), IN pColName varchar(64), IN pLen int)
BEGIN
  DECLARE curLen int DEFAULT NULL;
  DECLARE colFound int DEFAULT 0;
  SELECT COUNT(*), MAX(`CHARACTER_MAXIMUM_LENGTH`) INTO colFound, curLen FROM information_schema.`COLUMNS`
    WHERE `TABLE_SCHEMA` = pDbName AND `TABLE_NAME` = pTbName AND `COLUMN_NAME` = pColName;
  IF colFound = 0 THEN
    SET @uts_sql = CONCAT('ALTER TABLE `', REPLACE(pDbName, '`', '``'), '`.`', REPLACE(pTbName, '`', '``'),
      '` ADD `', REPLACE(pColName, '`', '``'), '` varchar(', pLen, ') DEFAULT NULL');
  ELSEIF curLen IS NOT NULL AND curLen < pLen THEN
    SET @uts_sql = CONCAT('ALTER TABLE `', REPLACE(pDbName, '`', '``'), '`.`', REPLACE(pTbName, '`', '``'),
      '` MODIFY `', REPLACE(pColName, '`', '``'), '` varchar(', pLen, ') DEFAULT NULL');
  ELSE
    SET @uts_sql = NULL;
  END IF;
  IF @uts_sql IS NOT NULL THEN
    PREPARE utsStmt FROM @uts_sql;
    EXECUTE utsStmt;
    DEALLOCATE PREPARE utsStmt;
  END IF;
END //

-- Enters a barcode in the SN list unless it is there with this SN type: the remote side of
-- InsertBarcodeToLocal.
CREATE PROCEDURE IF NOT EXISTS `AlterSnListBarcode`(IN pOrderID int, IN pOrderInternalID int, IN pProductID int, IN pBarCode varchar(64), IN pSnType int)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM `TBL_SnList` WHERE `BarCode` = pBarCode AND `SnType` = pSnType) THEN
    INSERT INTO `TBL_SnList` (`OrderID`, `OrderInternalID`, `ProductID`, `BarCode`, `SnType`)
      VALUES (pOrderID, pOrderInternalID, pProductID, pBarCode, pSnType);
  END IF;
END //

-- Stores one station's test time and result (S<n>, Result<n>) for a barcode, and the assembled
-- barcodes when given: the remote side of UpdateLocalSnList.
CREATE PROCEDURE IF NOT EXISTS `UpdateSnListBarcode`(IN pBarCode varchar(64), IN pSnListOrder int, IN pTestTime datetime, IN pResult int, IN pAssemblySn varchar(254))
BEGIN
  SET @uts_sql = CONCAT('UPDATE `TBL_SnList` SET `S', pSnListOrder, '` = ?, `Result', pSnListOrder, '` = ?');
  IF IFNULL(pAssemblySn, '') = '' THEN
    SET @uts_sql = CONCAT(@uts_sql, ' WHERE `BarCode` = ?');
    PREPARE utsStmt FROM @uts_sql;
    EXECUTE utsStmt USING pTestTime, pResult, pBarCode;
  ELSE
    SET @uts_sql = CONCAT(@uts_sql, ', `AssemblySn` = ?, `AssemblyTime` = ? WHERE `BarCode` = ?');
    PREPARE utsStmt FROM @uts_sql;
    EXECUTE utsStmt USING pTestTime, pResult, pAssemblySn, pTestTime, pBarCode;
  END IF;
  DEALLOCATE PREPARE utsStmt;
END //

-- As UpdateSnListBarcode, and ties the barcode to the internal (M/O) order it was made for.
CREATE PROCEDURE IF NOT EXISTS `UpdateSnListBarcode_MO`(IN pBarCode varchar(64), IN pSnListOrder int, IN pTestTime datetime, IN pResult int, IN pAssemblySn varchar(254), IN pOrderInternalID int)
BEGIN
  CALL `UpdateSnListBarcode`(pBarCode, pSnListOrder, pTestTime, pResult, pAssemblySn);
  UPDATE `TBL_SnList` SET `OrderInternalID` = pOrderInternalID WHERE `BarCode` = pBarCode;
END //
DELIMITER ;

INSERT INTO `TBL_ProductTypes` (`ProductType`, `Remark`) VALUES ('通用', '默认产品类型');
INSERT INTO `TBL_ProductionLine` (`Name`, `Description`) VALUES ('Line1', '默认产线');
