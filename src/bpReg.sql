-- Makes bpReg.nbs
CREATE TABLE uidl (
Ruleid Long,
MsgNo Long,
Uidl TEXT(255)
);
