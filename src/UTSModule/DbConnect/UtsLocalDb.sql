-- The local SQLite database: the tables the program reads and writes on the test computer, with
-- the rows it needs to start. Create the file with:  sqlite3 UtsDb.db3 < UtsLocalDb.sql
-- The app list and app log tables are made by AppRegister itself; the per-station test-log
-- tables by DbConnector.UtsCreateTestLogTableToLocal.

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_User` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `UserName` varchar(64) NOT NULL,
  `Password` varchar(32) NOT NULL,
  `CompanyID` int NOT NULL DEFAULT 0,
  `CreateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `Mobile` varchar(32) DEFAULT NULL,
  `WeiXin` varchar(64) DEFAULT NULL,
  `Email` varchar(128) DEFAULT NULL,
  `IsValid` tinyint NOT NULL DEFAULT 1
);

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_ErrCode` (
  `ErrCode` varchar(16) PRIMARY KEY NOT NULL,
  `ErrMsg` varchar(254) DEFAULT NULL,
  `ErrColor` varchar(8) NOT NULL DEFAULT 'FFFFFF',
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_TestPlanTips` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `ColName` varchar(64) NOT NULL,
  `ColType` varchar(64) DEFAULT NULL,
  `ColDesc` varchar(254) DEFAULT NULL,
  `ColValue` varchar(254) DEFAULT NULL,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The command catalogue, laid out the way TestCmd.InitCommand reads a row (see UtsRemoteDb.sql).
CREATE TABLE IF NOT EXISTS `TBL_UTS_Manage_UtsCmdList` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `CmdType` varchar(64) NOT NULL,
  `CmdName` varchar(64) NOT NULL,
  `CmdDesc` varchar(254) DEFAULT NULL,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `ParamCount` int NOT NULL DEFAULT 0,
  `ParamDesc1` text, `ParamType1` text, `ParamLower1` text, `ParamUpper1` text, `ParamValue1` text,
  `ParamDesc2` text, `ParamType2` text, `ParamLower2` text, `ParamUpper2` text, `ParamValue2` text,
  `ParamDesc3` text, `ParamType3` text, `ParamLower3` text, `ParamUpper3` text, `ParamValue3` text,
  `ParamDesc4` text, `ParamType4` text, `ParamLower4` text, `ParamUpper4` text, `ParamValue4` text,
  `ParamDesc5` text, `ParamType5` text, `ParamLower5` text, `ParamUpper5` text, `ParamValue5` text,
  `ParamDesc6` text, `ParamType6` text, `ParamLower6` text, `ParamUpper6` text, `ParamValue6` text,
  `ParamDesc7` text, `ParamType7` text, `ParamLower7` text, `ParamUpper7` text, `ParamValue7` text,
  `ParamDesc8` text, `ParamType8` text, `ParamLower8` text, `ParamUpper8` text, `ParamValue8` text,
  `ParamDesc9` text, `ParamType9` text, `ParamLower9` text, `ParamUpper9` text, `ParamValue9` text
);

-- CacheTable.CreateTableString: remote statements that wait for upload.
Create Table If Not Exists `TBL_Table_CaChe` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,
  `DateTime` DateTime NOT NULL ,
  `Operator` integer,
  `SqlCmd` text NOT NULL ,
  `IsUpload` bit NOT NULL ,
  `ErrorCode` varchar(64) ,
  `ErrorMessage` varchar(255) ,
  `Remark` varchar(255) );

-- The customer tables, in SQLite form of their CreateTableString definitions.
CREATE TABLE If Not Exists `TBL_Project` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `ProductTypeID` int Not NULL,
  `ProjectName` varchar(64) Not NULL,
  `Description` varchar(64) DEFAULT NULL,
  `UserID` int Not NULL,
  `CreateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `EolDate` datetime DEFAULT NULL,
  `Remark` varchar(255) DEFAULT NULL,
  `ImageName` varchar(255) DEFAULT NULL,
  `PreviewImage` blob DEFAULT NULL,
  `Price` float DEFAULT NULL,
  `Currency` varchar(10) DEFAULT NULL,
  `IsValid` tinyint(4) DEFAULT 1,
  `SnType` int NOT NULL DEFAULT 1
);
CREATE TABLE If Not Exists `TBL_StationList` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `ProjectID` int NOT NULL,
  `StationName` varchar(128) NOT NULL,
  `StationType` varchar(128) NOT NULL,
  `ArtworkOrder` int NOT NULL,
  `SnListOrder` int NOT NULL,
  `StationDesc` varchar(128) DEFAULT NULL,
  `LastUpdateDate` datetime DEFAULT NULL,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `LogTableName` varchar(128) DEFAULT NULL,
  `PreviewImage` blob DEFAULT NULL,
  `Remark` varchar(128) DEFAULT NULL,
  `PacketName` varchar(128) DEFAULT NULL,
  `PacketMd5` varchar(32) DEFAULT NULL,
  `Isvalid` tinyint(4) not NULL DEFAULT 1,
  `SnType` int not NULL DEFAULT 1,
  `EditPwd` varchar(32) DEFAULT NULL,
  `ReleasePwd` varchar(32) DEFAULT NULL
);
CREATE TABLE If Not Exists `TBL_TP_Release_Log` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `ProjectID` int NOT NULL,
  `StationID` int NOT NULL,
  `CreateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `Description` text NOT NULL,
  `Remark` varchar(128) DEFAULT NULL,
  `PacketName` varchar(128) NOT NULL,
  `PacketMd5` varchar(32) NOT NULL,
  `IsValid` tinyint(4) NOT NULL DEFAULT 1,
  `UserID` int NOT NULL,
  `UserName` varchar(254) NOT NULL,
  `PublicIP` varchar(64) NOT NULL,
  `ComputerName` varchar(254) NOT NULL,
  `SID` varchar(64) NOT NULL
);
CREATE TABLE If Not Exists `TBL_SnList` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `OrderID` int NOT NULL,
  `OrderInternalID` int NOT NULL,
  `ProductID` int NOT NULL,
  `BarCode` varchar(64) NOT NULL,
  `CreateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `SnType` int NOT NULL DEFAULT 1,
  `AssemblySn` varchar(254) DEFAULT NULL,
  `AssemblyTime` datetime DEFAULT NULL,
  `S1` datetime DEFAULT NULL,
  `S2` datetime DEFAULT NULL,
  `S3` datetime DEFAULT NULL,
  `S4` datetime DEFAULT NULL,
  `S5` datetime DEFAULT NULL,
  `S6` datetime DEFAULT NULL,
  `S7` datetime DEFAULT NULL,
  `S8` datetime DEFAULT NULL,
  `S9` datetime DEFAULT NULL,
  `S10` datetime DEFAULT NULL,
  `S11` datetime DEFAULT NULL,
  `S12` datetime DEFAULT NULL,
  `Result1` tinyint(4) DEFAULT NULL,
  `Result2` tinyint(4) DEFAULT NULL,
  `Result3` tinyint(4) DEFAULT NULL,
  `Result4` tinyint(4) DEFAULT NULL,
  `Result5` tinyint(4) DEFAULT NULL,
  `Result6` tinyint(4) DEFAULT NULL,
  `Result7` tinyint(4) DEFAULT NULL,
  `Result8` tinyint(4) DEFAULT NULL,
  `Result9` tinyint(4) DEFAULT NULL,
  `Result10` tinyint(4) DEFAULT NULL,
  `Result11` tinyint(4) DEFAULT NULL,
  `Result12` tinyint(4) DEFAULT NULL
);
CREATE TABLE If Not Exists `TBL_OrderInternal` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `OrderID` int NOT NULL,
  `CompanyID` int NOT NULL,
  `ProductTypeID` int NOT NULL,
  `ProductID` int NOT NULL,
  `OrderStatus` int NOT NULL,
  `InternalNo` varchar(64) NOT NULL,
  `CreateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `DeliveryTime` datetime DEFAULT NULL,
  `ObjectiveYield` int DEFAULT NULL,
  `ObjectiveYieldTotal` int DEFAULT NULL,
  `Station` varchar(64) DEFAULT NULL,
  `BarCode` varchar(254) DEFAULT NULL
);
CREATE TABLE If Not Exists `TBL_Orders` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `CompanyID` int NOT NULL,
  `ProductID` int NOT NULL,
  `OrderNo` varchar(64) NOT NULL DEFAULT '',
  `OrderCount` int NOT NULL DEFAULT 0,
  `DeliveryTime` datetime DEFAULT NULL,
  `CreateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `CostPrice` float DEFAULT NULL,
  `TransactPrice` float DEFAULT NULL,
  `OrderStatus` int DEFAULT NULL
);
CREATE TABLE If Not Exists `TBL_ProductTypes` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `ProductType` varchar(255) Not NULL,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `Remark` varchar(255) DEFAULT NULL
);
CREATE TABLE If Not Exists `TBL_ProductionLine` (
  `ID` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
  `Name`  varchar(64) NOT NULL DEFAULT '',
  `Description` varchar(255) DEFAULT NULL,
  `UpdateTime` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  `Remark` varchar(255) DEFAULT NULL
);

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

INSERT INTO `TBL_ProductTypes` (`ProductType`, `Remark`) VALUES ('通用', '默认产品类型');
INSERT INTO `TBL_ProductionLine` (`Name`, `Description`) VALUES ('Line1', '默认产线');
