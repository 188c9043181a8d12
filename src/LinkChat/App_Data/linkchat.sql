-- The LinkChat site's database: the tables that LinkChatDbEntities maps, and the site's one AdminWeb row
-- (its EMAIL and PASSWORD are the admin's sign-in).
CREATE TABLE "Users" ("UID" serial PRIMARY KEY, "FName" text, "LName" text, "Email" text, "Password" text,
    "City" text, "RDate" timestamp NOT NULL, "Dp" text, "Cover" text);
CREATE TABLE "AdminWebs" ("ID" serial PRIMARY KEY, "ABOUT" text, "EMAIL" text, "LOGO" text, "PASSWORD" text, "THEME" text);
CREATE TABLE "Links" ("ID" serial PRIMARY KEY, "LinkOf" int4 NOT NULL, "LinkWith" int4 NOT NULL);
CREATE TABLE "RandChatLinks" ("ID" serial PRIMARY KEY, "LinkOf" int4 NOT NULL, "LinkWith" int4 NOT NULL, "DateTime" timestamp NOT NULL);
CREATE TABLE "Messages" ("MID" serial PRIMARY KEY, "SenderID" int4 NOT NULL, "ReceiverID" int4 NOT NULL,
    "MessageTime" timestamp NOT NULL, "Statement" text, "MsgImage" text, "Seen" text);
CREATE TABLE "ProfileDatas" ("PID" serial PRIMARY KEY, "UserID" int4 NOT NULL, "PostTime" timestamp NOT NULL,
    "Image" text, "Subject" text, "Status" text, "Privacy" text);
CREATE TABLE "Commentas" ("ID" serial PRIMARY KEY, "PID" int4 NOT NULL, "Statement" text, "UserID" int4 NOT NULL,
    "UserName" text, "CTime" timestamp NOT NULL);
CREATE TABLE "Conversations" ("ConversationID" serial PRIMARY KEY, "OwnerID" int4 NOT NULL, "ConvoName" text, "ConvoImage" text);
CREATE TABLE "ConvoLinks" ("ID" serial PRIMARY KEY, "ConvoID" int4 NOT NULL, "UserID" int4 NOT NULL);
CREATE TABLE "CMessages" ("CMID" serial PRIMARY KEY, "ConvoID" int4 NOT NULL, "SenderID" int4 NOT NULL, "SenderName" text,
    "MessageTime" timestamp NOT NULL, "Statement" text, "MsgImage" text);
INSERT INTO "AdminWebs" ("ABOUT", "EMAIL", "LOGO", "PASSWORD", "THEME")
    VALUES ('LinkChat links people: post, comment, chat and talk in conversations.', 'admin@linkchat.local',
    '/Content/Images/1a.jpg', 'admin', '/Content/Images/fk.png');
