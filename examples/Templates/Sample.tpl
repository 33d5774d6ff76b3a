[Field s_name]
Header=Section name
ToolTip=Name of the section
StateBits=1
MaxLength=20

[Field s_material]
Header=Material
ToolTip=Pipe material
StateBits=12
ListItem=01|Concrete
ListItem=02|Clay

[Field s_length]
Header=Length
ToolTip=Length in m
StateBits=66

[Grid grid_s]
F1=s_name;3
F2=s_status1;2
F3=s_material;3
F4=s_length;2
F5=s_memo;0

[Grid grid_n]
F1=n_name;3
F2=n_depth;2

[ColWidths]
grid_s=0.2;0.027;0.15;0.1
grid_n=0.3;0.25

[Common]
Unit=m
Depth=n_depth * 100

[RptItem P1_T2_L1]
Caption=Section
DataField=s_name
Font0=5;10;FF
Font1=10;9;8000
Width=0,15
Visible=1
CType=1

[RptItem P1_T2_I1]
LogoFile=logo.bmp
LogoPositionRight=500
FreeText=Inspection report
Visible=0

[PipeColors]
EvaluateField=s_material
Color1=&HFF, 01
Color2=65280, 02

[Symbol_Manhole]
SymbolField=
Symbol1=A,B, C
Symbol2=D

[Symbol_Obs]
Symbol3=BAB,BAC

[Symbol_SectionEntry]
Symbol1=L1
Symbol100=X1,X2

[Rehabilitation]
R1=BAB
R1Color=255
R1Description=Repair
R2Description=Renew
R2=BAC

[ClassColorDefault]
ButtonColor0=255
ButtonCaption0=Class 0
TextA0=Line1<vbCrLf>Line2

ButtonColor1=65280
ButtonCaption1=Class 1
TextB1=Good
