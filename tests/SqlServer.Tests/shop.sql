-- A part's tables as the stand-in takes them: the shop master of the POS database and a procedure with an output.
CREATE TABLE [dbo].[MED_SHOP_MAST] (
    [MSM_ID] [int] IDENTITY(1,1) NOT NULL,
    [MSM_CUSTOMERID] [varchar](50) NULL,
    [MSM_DEFAULT] [bit] NULL DEFAULT ((0)),
    [MSM_CREATED] [datetime] NULL DEFAULT (getdate()),
    CONSTRAINT [PK_MED_SHOP_MAST] PRIMARY KEY CLUSTERED ([MSM_ID] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE PROCEDURE [dbo].[proc_shop_count] @default bit, @status nvarchar(200) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SELECT @status = 'shops=' + CAST(COUNT(*) AS varchar(10)) FROM MED_SHOP_MAST WHERE MSM_DEFAULT = @default
END
