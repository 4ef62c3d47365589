# The host's part of the WP scenario for two carriers: mono out/host/host.exe stubs/host/wp.sml
# Start the engine and click WP開始; click 終了予約 while the second carrier runs to end after it.
wait S6F11 ceid=3001
# CarrierArrived: ProceedWithCarrier (carrier id verified)
S3F17 W
<L [5] <U4 1> <A "ProceedWithCarrier"> <A "CAR001"> <U1 1> <L [0]>>
.
wait S6F11 ceid=3002
# CarrierIDVerified: ProceedWithCarrier with the slot map and content
S3F17 W
<L [5] <U4 2> <A "ProceedWithCarrier"> <A "CAR001"> <U1 1>
  <L [3]
    <L [2] <A "Capacity"> <U1 2>>
    <L [2] <A "ContentMap"> <L [2] <L [2] <A "LOT001"> <A "W001">> <L [2] <A "LOT001"> <A "W002">>>>
    <L [2] <A "SlotMap"> <L [2] <U1 3> <U1 3>>>
  >
>
.
wait S6F11 ceid=3003
# RecipeRequested: S15F13 recipe create
S15F13 W
<L [5] <U4 3> <BOOLEAN 0> <A "RCP001"> <L [0]> <A "recipe body">>
.
wait S6F11 ceid=3004
# ProcessJobRequested: S16F11 process job create
S16F11 W
<L [7] <U4 4> <A "PJ001"> <B 0x0D> <L [1] <L [2] <A "CAR001"> <L [2] <U1 1> <U1 2>>>>
  <L [3] <U1 1> <A "RCP001"> <L [0]>> <BOOLEAN 1> <L [0]>>
.
wait S6F11 ceid=3005
# ControlJobRequested: S14F9 control job create
S14F9 W
<L [3] <A "CJ001"> <A "ControlJob"> <L [1] <L [2] <A "ObjID"> <A "CJ001">>>>
.
wait S6F11 ceid=3007
# ProcessCompleted: S14F11 control job delete
S14F11 W
<L [2] <A "CJ001"> <L [0]>>
.
wait S6F11 ceid=3008
# CarrierUnloaded; the second carrier
wait S6F11 ceid=3001
S3F17 W
<L [5] <U4 5> <A "ProceedWithCarrier"> <A "CAR002"> <U1 1> <L [0]>>
.
wait S6F11 ceid=3002
S3F17 W
<L [5] <U4 6> <A "ProceedWithCarrier"> <A "CAR002"> <U1 1>
  <L [3]
    <L [2] <A "Capacity"> <U1 2>>
    <L [2] <A "ContentMap"> <L [2] <L [2] <A "LOT002"> <A "W003">> <L [2] <A "LOT002"> <A "W004">>>>
    <L [2] <A "SlotMap"> <L [2] <U1 3> <U1 3>>>
  >
>
.
wait S6F11 ceid=3003
S15F13 W
<L [5] <U4 7> <BOOLEAN 0> <A "RCP002"> <L [0]> <A "recipe body">>
.
wait S6F11 ceid=3004
S16F11 W
<L [7] <U4 8> <A "PJ002"> <B 0x0D> <L [1] <L [2] <A "CAR002"> <L [2] <U1 1> <U1 2>>>>
  <L [3] <U1 1> <A "RCP002"> <L [0]>> <BOOLEAN 1> <L [0]>>
.
wait S6F11 ceid=3005
S14F9 W
<L [3] <A "CJ002"> <A "ControlJob"> <L [1] <L [2] <A "ObjID"> <A "CJ002">>>>
.
wait S6F11 ceid=3007
S14F11 W
<L [2] <A "CJ002"> <L [0]>>
.
wait S6F11 ceid=3008
quit
